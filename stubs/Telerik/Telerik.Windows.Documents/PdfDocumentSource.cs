// Stand-in for Telerik.Windows.Documents.Fixed.PdfDocumentSource: the PDF a RadPdfViewer shows, read from a stream.
using System.IO;

namespace Telerik.Windows.Documents.Fixed
{
    public class PdfDocumentSource
    {
        public PdfDocumentSource(Stream stream)
        {
            var copy = new MemoryStream();
            stream.CopyTo(copy);
            Data = copy.ToArray();
        }

        /// <summary>The bytes of the PDF.</summary>
        internal byte[] Data { get; private set; }
    }
}
