/*
 * Builds PDFs with the BelleTor library and checks what comes out. The first test draws a two-page
 * A4 document and prints it through a PrintJob with the options a printer dialog would set. It
 * waits for the Succeeded event, then finds the job's XML record in the BelleTorSpool folder under
 * the temp path by its unique document name, and checks every option and the spooled PDF's pages.
 * The second test writes a one-page PDF, opens it with and without a password, and reads the file
 * name from the native block behind InputPdf's private docInfo field.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Xml.Linq;
using ceTe.BelleTor;
using ceTe.BelleTor.PageElements;
using ceTe.BelleTor.Printing;
using ceTe.BelleTor.Text;
using Xunit;

namespace Cimiratkitolto.Tests.Pdf
{
    public class PrintJobSpoolTests
    {
        [Fact]
        public void PrintedPdfLandsInSpoolFolderWithJobOptions()
        {
            Font font;
            // The font is still used after this stream closes, so the constructor has to read all
            // it needs inside the block. The test also needs Liberation Sans at this exact path.
            using (var stream = File.OpenRead("/usr/share/fonts/truetype/liberation/LiberationSans-Regular.ttf"))
            {
                font = new OpenTypeFont(stream, LineBreaker.Default);
            }
            var document = new Document();
            for (int i = 1; i <= 2; i++)
            {
                var page = new Page { Dimensions = new PageDimensions(PageSize.A4, ceTe.BelleTor.PageOrientation.Portrait) };
                page.Elements.Add(new Label("Tértivevény " + i, 0, 0, 0, 0) { Font = font, X = 40, Y = 40, Width = 300, Height = 20 });
                document.Pages.Add(page);
            }
            // A fresh GUID as the document name lets the spool lookup below pick this run's record
            // from among any earlier ones.
            string name = Guid.NewGuid().ToString();

            // The key is expected to be refused, yet the job below must still run to completion.
            Assert.False(PrintJob.AddLicense("YOUR-BELLETOR-LICENSE-KEY"));
            // The calls of the Logic's PdfPrinter.Print, with the options a printer dialog gives.
            using (var input = new InputPdf(document.Draw()))
            using (var printJob = new PrintJob(new Printer("Irodai nyomtató"), input))
            {
                printJob.DocumentName = name;
                // The count is capped at the printer's MaxCopies, but the spool record must show
                // 2, so the printer has to allow at least two copies.
                printJob.PrintOptions.Copies = Math.Min(printJob.Printer.MaxCopies, 2);
                printJob.PrintOptions.Collate = true;
                printJob.PrintOptions.Color = false;
                printJob.PrintOptions.DuplexMode = DuplexMode.DuplexVertical;
                printJob.PrintOptions.Orientation.Rotated = true;
                printJob.PrintOptions.Orientation.Type = OrientationType.Landscape;
                Assert.True(printJob.PrintOptions.SetPaperSourceByName("Tray 2"));
                Assert.True(printJob.PrintOptions.SetResolutionByDpi(300, 300));
                Assert.True(printJob.PrintOptions.SetPaperSizeByName("A5"));
                // An unknown name returns false and leaves the earlier A5 in place, as the
                // record's paperSize attribute shows.
                Assert.False(printJob.PrintOptions.SetPaperSizeByName("Nincs ilyen"));
                // Succeeded may be raised after Print returns, so the handler sets this handle and
                // the test waits up to 10 seconds for it.
                var succeeded = new ManualResetEvent(false);
                printJob.Succeeded += (s, e) => succeeded.Set();

                printJob.Print();

                Assert.True(succeeded.WaitOne(10000));
                Assert.Equal(PrintJobStatus.Complete, printJob.Status);
            }

            string spool = Path.Combine(Path.GetTempPath(), "BelleTorSpool");
            XElement options = Directory.GetFiles(spool, "*.xml").Select(XElement.Load)
                .Single(x => (string)x.Attribute("document") == name);
            Assert.Equal("Irodai nyomtató", (string)options.Attribute("printer"));
            Assert.Equal("2", (string)options.Attribute("copies"));
            Assert.Equal("true", (string)options.Attribute("collate"));
            Assert.Equal("false", (string)options.Attribute("color"));
            Assert.Equal("Vertical", (string)options.Attribute("duplex"));
            Assert.Equal("A5", (string)options.Attribute("paperSize"));
            Assert.Equal("Tray 2", (string)options.Attribute("paperSource"));
            Assert.Equal("300x300", (string)options.Attribute("resolution"));
            Assert.Equal("Landscape", (string)options.Attribute("orientation"));
            // The file attribute names the spooled PDF inside the spool folder, and PdfPig reads
            // it back independently of BelleTor.
            using (var spooled = UglyToad.PdfPig.PdfDocument.Open(Path.Combine(spool, (string)options.Attribute("file"))))
            {
                Assert.Equal(2, spooled.NumberOfPages);
                Assert.Contains("Tértivevény 2", spooled.GetPage(2).Text);
            }
        }

        [Fact]
        public void OpenedFileKeepsItsNameInTheDocumentBlock()
        {
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".pdf");
            var document = new Document();
            document.Pages.Add(new Page());
            File.WriteAllBytes(path, document.Draw());
            // Mono's reflection can't read a pointer field, so a small method reads the block's address.
            var read = new System.Reflection.Emit.DynamicMethod("docInfo", typeof(IntPtr), new[] { typeof(InputPdf) }, typeof(InputPdf), true);
            var il = read.GetILGenerator();
            il.Emit(System.Reflection.Emit.OpCodes.Ldarg_0);
            // The emitted method loads the private field straight from its first argument. The
            // DynamicMethod is owned by InputPdf and skips visibility checks, which is what allows
            // this access.
            il.Emit(System.Reflection.Emit.OpCodes.Ldfld, typeof(InputPdf).GetField("docInfo", BindingFlags.NonPublic | BindingFlags.Instance));
            il.Emit(System.Reflection.Emit.OpCodes.Ret);
            var docInfo = (Func<InputPdf, IntPtr>)read.CreateDelegate(typeof(Func<InputPdf, IntPtr>));
            using (var withPassword = new InputPdf(path, ""))
            using (var withoutPassword = new InputPdf(path))
            {
                // The file name pointer follows the size, in the block's second pointer-sized slot.
                foreach (InputPdf input in new[] { withPassword, withoutPassword })
                {
                    // ReadIntPtr at offset IntPtr.Size (8 on 64-bit, 4 on 32-bit) fetches the
                    // pointer, and PtrToStringUni reads the UTF-16 text up to its terminator. Only
                    // the file name is expected, not its folder.
                    Assert.Equal(Path.GetFileName(path), Marshal.PtrToStringUni(Marshal.ReadIntPtr(docInfo(input), IntPtr.Size)));
                }
            }
            File.Delete(path);
        }
    }
}
