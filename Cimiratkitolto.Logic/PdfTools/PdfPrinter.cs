/*
 * Sends a finished PDF byte array to a printer through the BelleTor print job API, mapping
 * System.Drawing PrinterSettings onto the job's options. Print runs the work on a task but blocks
 * on it, so the caller waits for the whole job and receives failures as an ApplicationException.
 * Errors while setting options are only logged and do not stop printing. A failure of the print
 * itself is logged twice and rethrown. IsFileLocked is a standalone helper that tests whether a
 * file can be opened exclusively.
 */
namespace Cimiratkitolto.Logic.PdfTools
{
    using ceTe.BelleTor.Printing;
    using Cimiratkitolto.Logic.Common;
    using System;
    using System.IO;
    using System.Threading.Tasks;
    using S = System.Drawing.Printing;

    public class PdfPrinter
    {
        private S.PrinterSettings ps;

        private string _tempFileName = string.Empty;

        public PdfPrinter()
        {
            ps = new S.PrinterSettings();

            // The license is registered before any PrintJob is created, and again by each new
            // PdfPrinter instance.
            PrintJob.AddLicense("YOUR-BELLETOR-LICENSE-KEY");
        }



        /// <summary>
        /// The job runs on a background task and the call returns once it has spooled; a failure
        /// there is logged and thrown to this caller.
        /// </summary>
        public void Print(byte[] pPdf, S.PrinterSettings ps)
        {
            // GetAwaiter().GetResult() at the end blocks the calling thread until the task
            // completes. It rethrows the task's exception directly rather than wrapped in an
            // AggregateException.
            Task.Factory.StartNew(() =>
            {
                try
                {
                    using (InputPdf input = new InputPdf(pPdf))
                    {
                        using (PrintJob printJob = new PrintJob(new Printer(ps.PrinterName), input))
                        {
                            try
                            {

                                // Copies are capped at the printer's limit: with MaxCopies 5 and
                                // 10 requested, 5 are printed.
                                if (printJob.Printer.MaxCopies < ps.Copies)
                                {
                                    printJob.PrintOptions.Copies = printJob.Printer.MaxCopies;
                                }
                                else
                                {
                                    printJob.PrintOptions.Copies = ps.Copies;
                                }

                                printJob.PrintOptions.Collate = ps.Collate;
                                // Colour is always off. Duplex then maps Vertical and Horizontal
                                // to the matching modes, and every other value, including Default,
                                // to Simplex.
                                printJob.PrintOptions.Color = false;


                                //// Duplex mode
                                printJob.PrintOptions.DuplexMode =
                                    (ps.Duplex == S.Duplex.Vertical)? DuplexMode.DuplexVertical:
                                        (ps.Duplex == S.Duplex.Horizontal)? DuplexMode.DuplexHorizontal:
                                        DuplexMode.Simplex;

                                // Orientation
                                printJob.PrintOptions.Orientation.Rotated = ps.DefaultPageSettings.Landscape;
                                printJob.PrintOptions.Orientation.Type =
                                    ps.DefaultPageSettings.Landscape ? OrientationType.Landscape : OrientationType.Portrait;

                                // Nyomtató tálca
                                if (ps.DefaultPageSettings.PaperSource != null)
                                {
                                    // Only a non-empty source name is applied here.
                                    if (string.IsNullOrEmpty(ps.DefaultPageSettings.PaperSource.SourceName) == false)
                                    {
                                        // Nyomtató tálca
                                        printJob.PrintOptions.SetPaperSourceByName(ps.DefaultPageSettings.PaperSource.SourceName);
                                    }
                                }


                                // Felbontás
                                printJob.PrintOptions.SetResolutionByDpi(ps.DefaultPageSettings.PrinterResolution.X, ps.DefaultPageSettings.PrinterResolution.Y);

                                // Papírméret név alapján
                                printJob.PrintOptions.SetPaperSizeByName(ps.DefaultPageSettings.PaperSize.PaperName);

                                // Nyomtató tálca
                                printJob.PrintOptions.SetPaperSourceByName(ps.DefaultPageSettings.PaperSource.SourceName);

                            }
                            catch (Exception ex)
                            {
                                // Any failure while setting options lands here and is logged at
                                // Info level. The job then prints with whatever options were set
                                // before the failing step.
                                Logolas.Instance.Info("Nyomtató beállítás sikertelen.",ex);
                            }

                            try
                            {
                                printJob.Print();
                            }
                            catch(Exception ex)
                            {
                                // Print failures are logged and passed on to the outer catch.
                                Logolas.Instance.Info("Nyomtatás sikertelen.",ex);
                                throw;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Catches failures from opening the PDF, creating the job or printing, logs
                    // them as errors and wraps them with the same message.
                    Logolas.Instance.Error("A nyomtatás sikertelen.", ex);
                    throw new ApplicationException("A nyomtatás sikertelen.", ex);
                }
            }).GetAwaiter().GetResult();
        }

        /// <summary>
        /// Returns true when the file cannot be opened for exclusive read-write. A missing file
        /// also counts, since FileNotFoundException is an IOException. Other exceptions, such as
        /// UnauthorizedAccessException, are not caught.
        /// </summary>
        protected virtual bool IsFileLocked(FileInfo file)
        {
            FileStream stream = null;

            try
            {
                stream = file.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None);
            }
            catch (IOException)
            {
                //the file is unavailable because it is:
                //still being written to
                //or being processed by another thread
                //or does not exist (has already been processed)
                return true;
            }
            finally
            {
                // The stream is closed in finally, so a successful probe does not leave the file
                // locked.
                if (stream != null)
                    stream.Close();
            }

            return false;
        }
    }
}
