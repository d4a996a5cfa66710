// Stand-in for the ceTe.BelleTor page elements (not the maker's code): the shapes and texts drawn with PDFsharp.
using System;
using System.Collections;
using System.Collections.Generic;
using PdfSharp.Drawing;

namespace ceTe.BelleTor.PageElements
{
    public abstract class PageElement
    {
        /// <summary>Draws the element; coordinates are points from the top-left corner, y down.</summary>
        internal abstract void Draw(XGraphics gfx);

        /// <summary>Where the element's own coordinates start; a table cell moves it there.</summary>
        internal virtual XPoint Position { get { return new XPoint(); } }

        /// <summary>Runs draw turned clockwise by angle degrees around (x, y).</summary>
        internal static void Rotated(XGraphics gfx, float angle, float x, float y, Action draw)
        {
            XGraphicsState state = gfx.Save();
            if (angle != 0) gfx.RotateAtTransform(angle, new XPoint(x, y));
            draw();
            gfx.Restore(state);
        }
    }

    public class Rectangle : PageElement
    {
        private readonly RgbColor borderColor;

        public Rectangle(float x, float y, float width, float height) : this(x, y, width, height, RgbColor.Black)
        {
        }

        public Rectangle(float x, float y, float width, float height, RgbColor borderColor)
        {
            X = x; Y = y; Width = width; Height = height;
            this.borderColor = borderColor;
        }

        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public float Angle { get; set; }
        public RgbColor FillColor { get; set; }

        internal override void Draw(XGraphics gfx)
        {
            XBrush brush = FillColor == null ? null : new XSolidBrush(FillColor.XColor);
            Rotated(gfx, Angle, X, Y, () => gfx.DrawRectangle(new XPen(borderColor.XColor, 1), brush, X, Y, Width, Height));
        }
    }

    public class Line : PageElement
    {
        private readonly float x1, y1, x2, y2, width;
        private readonly RgbColor color;
        private readonly LineStyle style;

        public Line(float x1, float y1, float x2, float y2, float width) : this(x1, y1, x2, y2, width, RgbColor.Black, LineStyle.Solid)
        {
        }

        public Line(float x1, float y1, float x2, float y2, float width, RgbColor color, LineStyle style)
        {
            this.x1 = x1; this.y1 = y1; this.x2 = x2; this.y2 = y2;
            this.width = width; this.color = color; this.style = style;
        }

        internal override void Draw(XGraphics gfx)
        {
            var pen = new XPen(color.XColor, width) { DashStyle = style == LineStyle.Dots ? XDashStyle.Dot : XDashStyle.Solid };
            gfx.DrawLine(pen, x1, y1, x2, y2);
        }
    }

    public class Circle : PageElement
    {
        private readonly float x, y, radius;

        /// <summary>A circle around the centre (x, y).</summary>
        public Circle(float x, float y, float radius)
        {
            this.x = x; this.y = y; this.radius = radius;
            BorderWidth = 1;
        }

        public float BorderWidth { get; set; }

        internal override void Draw(XGraphics gfx)
        {
            gfx.DrawEllipse(new XPen(XColors.Black, BorderWidth), x - radius, y - radius, 2 * radius, 2 * radius);
        }
    }

    public class Group : PageElement, IEnumerable<PageElement>
    {
        private readonly List<PageElement> elements = new List<PageElement>();

        public void Add(PageElement element)
        {
            elements.Add(element);
        }

        internal override void Draw(XGraphics gfx)
        {
            foreach (PageElement element in elements) element.Draw(gfx);
        }

        public IEnumerator<PageElement> GetEnumerator() { return elements.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return elements.GetEnumerator(); }
    }

    public class Image : PageElement
    {
        private readonly Imaging.ImageData data;
        private readonly float x, y;

        public Image(Imaging.ImageData data, float x, float y)
        {
            this.data = data; this.x = x; this.y = y;
        }

        public float Width { get; set; }
        public float Height { get; set; }

        internal override void Draw(XGraphics gfx)
        {
            using (XImage image = data.CreateXImage())
            {
                gfx.DrawImage(image, x, y, Width, Height);
            }
        }
    }
}
