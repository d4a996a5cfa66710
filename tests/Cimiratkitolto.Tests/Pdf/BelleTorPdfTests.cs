/*
 * Tests the BelleTor PDF library directly, without going through the Logic. The first test fills
 * an A5 page with a label and a 70-row table and moves overflow rows onto new pages in the loop
 * the Logic uses. PdfPig then checks the page count, the page size and where the rows break. The
 * second test draws a Code 128 and a QR code, turns the page into an image with the external
 * pdftoppm tool at 300 dpi, and decodes both codes with ZXing.
 */
using System.Diagnostics;
using System.IO;
using ceTe.BelleTor;
using ceTe.BelleTor.PageElements;
using ceTe.BelleTor.PageElements.BarCoding;
using ceTe.BelleTor.Text;
using UglyToad.PdfPig;
using Xunit;
using ZXing;

namespace Cimiratkitolto.Tests.Pdf
{
    public class BelleTorPdfTests
    {
        // The Logic embeds Arial; Liberation Sans (Debian's fonts-liberation) has the same metrics.
        private static Font LoadFont()
        {
            // A fixed system font path is used, so the tests need that file to exist.
            using (var stream = File.OpenRead("/usr/share/fonts/truetype/liberation/LiberationSans-Regular.ttf"))
            {
                return new OpenTypeFont(stream, LineBreaker.Default);
            }
        }

        [Fact]
        public void TableRowsFlowOverPagesAndTextReadsBack()
        {
            Font font = LoadFont();
            var document = new Document { Title = "teszt" };
            var page = new Page { Dimensions = new PageDimensions(PageSize.A5, PageOrientation.Portrait) };
            page.Elements.Add(new Label("Feladó: Kovács Ödön", 0, 0, 0, 0) { Font = font, FontSize = 10, X = 20, Y = 20, Width = 300, Height = 14 });
            var table = new Table2(20, 50, 300, 300);
            table.CellDefault.Font = font;
            table.CellDefault.FontSize = 8;
            table.Columns.Add(100);
            table.Columns.Add(200);
            // Seventy rows of 15 points each, with accented text in the second column, to check
            // glyph output on read-back.
            for (int i = 1; i <= 70; i++)
            {
                var row = table.Rows.Add(15);
                row.Cells.Add("Sor " + i);
                row.Cells.Add("Árvíztűrő tükörfúrógép");
            }
            // The Logic's own overflow loop (PdfGenerator): each page holds the rows that fit.
            page.Elements.Add(table);
            // GetOverflowRows returns a table of the rows that did not fit, or null once
            // everything fits. A page is added only when rows spill over, and the last page is
            // added after the loop.
            while ((table = table.GetOverflowRows()) != null)
            {
                document.Pages.Add(page);
                PageDimensions dimensions = page.Dimensions;
                page = new Page { Dimensions = dimensions };
                table.Y = 20;
                // Overflow pages use the full page height minus 40 points. On A5 that is 595.3 -
                // 40 = 555.3, which holds 37 rows. So 20 + 37 = 57 rows fill two pages and the
                // last 13 go to a third.
                table.Height = dimensions.Height - 40;
                page.Elements.Add(table);
            }
            document.Pages.Add(page);

            byte[] pdf = document.Draw();

            Assert.False(Document.AddLicense("YOUR-BELLETOR-LICENSE-KEY"));
            using (var read = PdfDocument.Open(pdf))
            {
                Assert.Equal(3, read.NumberOfPages); // 20 rows of 15 points fit in 300, then 37 in 555
                // A5 in points is about 419.5 by 595.3, compared here to zero decimal places.
                Assert.Equal(419.5, read.GetPage(1).Width, 0);
                Assert.Equal(595.3, read.GetPage(1).Height, 0);
                string first = read.GetPage(1).Text;
                Assert.Contains("Feladó: Kovács Ödön", first);
                // PdfPig returns the two cells with no separator between them. Row 20 is the last
                // on page 1, so row 21 must be absent.
                Assert.Contains("Sor 20Árvíztűrő tükörfúrógép", first);
                Assert.DoesNotContain("Sor 21", first);
                // Row 70 is among the 13 rows left for page 3.
                Assert.Contains("Sor 70", read.GetPage(3).Text);
            }
        }

        [Fact]
        public void BarCodesDecodeBackToTheirData()
        {
            LoadFont();
            var page = new Page { Dimensions = new PageDimensions(PageSize.A4, PageOrientation.Portrait) };
            // ShowText prints the encoded data under the bars. The data must decode back exactly.
            var code = new Code128("RL123456789HU", 50, 50, 40) { XDimensionMils = 15F, LookAhead = 0, FontSize = 8, ShowText = true };
            code.XDimension = 1;
            page.Elements.Add(code);
            page.Elements.Add(new QrCode("KULDEMENY:RL123456789HU", 50, 200, QrCodeEncoding.Byte, QrCodeErrorCorrectionLevel.Medium, QrCodeVersion.Version05) { XDimensionMils = 30F });
            var document = new Document();
            document.Pages.Add(page);

            // A random folder name keeps runs apart. The folder is deleted only after both
            // assertions pass.
            string dir = Path.Combine(Path.GetTempPath(), "belletor-" + Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            File.WriteAllBytes(Path.Combine(dir, "bar.pdf"), document.Draw());
            // pdftoppm must be on the PATH. With -singlefile it writes page.png into the working
            // folder, and WaitForExit makes sure the image exists before it is opened.
            Process.Start(new ProcessStartInfo("pdftoppm", "-r 300 -png -singlefile bar.pdf page") { WorkingDirectory = dir, UseShellExecute = false }).WaitForExit();

            using (var bitmap = new System.Drawing.Bitmap(Path.Combine(dir, "page.png")))
            {
                // TryHarder with rotation off, and DecodeMultiple, let one pass over the page find
                // both codes. Each assertion matches on both the format and the text.
                var reader = new BarcodeReader { AutoRotate = false, Options = { TryHarder = true } };
                Result[] results = reader.DecodeMultiple(bitmap);
                Assert.Contains(results, r => r.BarcodeFormat == BarcodeFormat.CODE_128 && r.Text == "RL123456789HU");
                Assert.Contains(results, r => r.BarcodeFormat == BarcodeFormat.QR_CODE && r.Text == "KULDEMENY:RL123456789HU");
            }
            Directory.Delete(dir, true);
        }
    }
}
