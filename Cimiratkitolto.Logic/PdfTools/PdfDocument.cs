/*
 * A PDF is held as a list of pages plus a file name, and the constructor starts Pages empty so it
 * is not null unless reassigned.
 */
using System.Collections.Generic;

namespace Cimiratkitolto.Logic.PdfTools
{
    /// <summary>
    /// Egy PDF tartalmát 
    /// </summary>
    public class PdfDocument
    {
        public PdfDocument()
        {
            Pages = new List<PdfPage>();
        }

        public List<PdfPage> Pages { get; set; }

        public string FileName { get; set; }
    }
}
