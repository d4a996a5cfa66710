// Stand-in for the ceTe.BelleTor PDF generation library (not the maker's code): a document of pages drawn with PDFsharp.
using System.Collections.Generic;
using System.IO;
using PdfSharp.Drawing;

namespace ceTe.BelleTor
{
    public class Document
    {
        private readonly List<Page> pages = new List<Page>();

        public List<Page> Pages { get { return pages; } }

        public string Title { get; set; }

        /// <summary>No licence key is accepted here; the document is not changed.</summary>
        public static bool AddLicense(string licenseKey)
        {
            return false;
        }

        /// <summary>Lays out every page and returns the PDF file's bytes.</summary>
        public byte[] Draw()
        {
            Font.EnsureResolver();
            using (var pdf = new PdfSharp.Pdf.PdfDocument())
            {
                if (Title != null) pdf.Info.Title = Title;
                foreach (Page page in pages)
                {
                    var pdfPage = pdf.AddPage();
                    pdfPage.Width = XUnit.FromPoint(page.Dimensions.Width);
                    pdfPage.Height = XUnit.FromPoint(page.Dimensions.Height);
                    using (XGraphics gfx = XGraphics.FromPdfPage(pdfPage))
                    {
                        gfx.TranslateTransform(page.Dimensions.LeftMargin, page.Dimensions.TopMargin);
                        foreach (PageElements.PageElement element in page.Elements)
                        {
                            element.Draw(gfx);
                        }
                    }
                }
                using (var ms = new MemoryStream())
                {
                    pdf.Save(ms, false);
                    return ms.ToArray();
                }
            }
        }
    }

    public class Page
    {
        private readonly List<PageElements.PageElement> elements = new List<PageElements.PageElement>();

        public Page()
        {
            Dimensions = new PageDimensions(PageSize.A4, PageOrientation.Portrait);
        }

        public PageDimensions Dimensions { get; set; }

        public List<PageElements.PageElement> Elements { get { return elements; } }
    }

    public enum PageSize { A4, A5, ISO_A4 }

    public enum PageOrientation { Portrait, Landscape }

    /// <summary>Page size and margins in points.</summary>
    public class PageDimensions
    {
        public PageDimensions(PageSize size, PageOrientation orientation)
        {
            float w = 595.28f, h = 841.89f;
            if (size == PageSize.A5) { w = 419.53f; h = 595.28f; }
            Width = orientation == PageOrientation.Landscape ? h : w;
            Height = orientation == PageOrientation.Landscape ? w : h;
        }

        public PageDimensions(float width, float height, float margin)
        {
            Width = width;
            Height = height;
            TopMargin = BottomMargin = LeftMargin = RightMargin = margin;
        }

        public float Width { get; private set; }
        public float Height { get; private set; }
        public float TopMargin { get; set; }
        public float BottomMargin { get; set; }
        public float LeftMargin { get; set; }
        public float RightMargin { get; set; }
    }

    public class RgbColor
    {
        private RgbColor(byte r, byte g, byte b) { XColor = XColor.FromArgb(r, g, b); }

        public static RgbColor Black { get { return new RgbColor(0, 0, 0); } }
        public static RgbColor White { get { return new RgbColor(255, 255, 255); } }

        internal XColor XColor { get; private set; }
    }

    public enum LineStyle { Solid, Dots }

    public enum TextAlign { Left, Center, Right }

    public enum VAlign { Top, Center, Bottom }
}
