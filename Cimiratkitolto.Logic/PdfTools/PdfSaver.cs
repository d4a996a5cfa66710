/*
 * Writes PDF bytes to a file path, first creating the containing folder if it is missing.
 */
using System;
using System.IO;

namespace Cimiratkitolto.Logic.PdfTools
{
    public class PdfSaver
    {
        public void Save(string path, byte[] pPdf)
        {
            try
            {
                // The folder is everything before the last backslash; a path without one makes
                // LastIndexOf return -1 and Substring throw.
                string mappa = path.Substring(0, path.LastIndexOf('\\'));

                if (!Directory.Exists(mappa))
                    Directory.CreateDirectory(mappa);

                File.WriteAllBytes(path, pPdf);
            }
            catch (System.Exception ex)
            {
                throw ex;
            }
        }
    }
}
