// Stand-in for the ceTe.BelleTor text elements (not the maker's code): wrapped text in a box, drawn with PDFsharp.
using System.Collections.Generic;
using PdfSharp.Drawing;

namespace ceTe.BelleTor.PageElements
{
    public class Label : PageElement
    {
        public Label(string text, float x, float y, float width, float height)
        {
            Text = text; X = x; Y = y; Width = width; Height = height;
            FontSize = 12;
            TextColor = RgbColor.Black;
        }

        public string Text { get; set; }
        public Font Font { get; set; }
        public float FontSize { get; set; }
        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public float Angle { get; set; }
        public TextAlign Align { get; set; }
        public VAlign VAlign { get; set; }
        public RgbColor TextColor { get; set; }
        public bool Underline { get; set; }

        internal override void Draw(XGraphics gfx)
        {
            Rotated(gfx, Angle, X, Y, () => DrawLines(gfx, Text, Font, FontSize, X, Y, Width, Height, Align, VAlign, TextColor, Underline));
        }

        /// <summary>Breaks the text to the box width and draws the lines aligned in the box.</summary>
        internal static void DrawLines(XGraphics gfx, string text, Font font, float size, float x, float y, float width, float height,
            TextAlign align, VAlign valign, RgbColor color, bool underline)
        {
            List<string> lines = ceTe.BelleTor.Text.LineBreaker.Default.Break(text, font, size, width);
            float lineHeight = font.GetLineHeight(size);
            float top = y;
            if (valign == VAlign.Center) top = y + (height - lines.Count * lineHeight) / 2;
            else if (valign == VAlign.Bottom) top = y + height - lines.Count * lineHeight;
            XFont xfont = font.GetXFont(size);
            var brush = new XSolidBrush(color.XColor);
            foreach (string line in lines)
            {
                float lineWidth = font.GetTextWidth(line, size);
                float left = align == TextAlign.Center ? x + (width - lineWidth) / 2 : align == TextAlign.Right ? x + width - lineWidth : x;
                gfx.DrawString(line, xfont, brush, new XRect(left, top, lineWidth, lineHeight), XStringFormats.TopLeft);
                if (underline)
                {
                    gfx.DrawLine(new XPen(color.XColor, size / 20), left, top + size * 1.05, left + lineWidth, top + size * 1.05);
                }
                top += lineHeight;
            }
        }
    }

    public class TextArea : PageElement
    {
        private readonly string text;
        private readonly float x, width, fontSize;
        private readonly Font font;

        public TextArea(string text, float x, float y, float width, float height, Font font, float fontSize)
        {
            this.text = text; this.x = x; Y = y; this.width = width; Height = height;
            this.font = font; this.fontSize = fontSize;
        }

        public float Y { get; set; }
        public float Height { get; set; }

        /// <summary>Height of one line of text.</summary>
        public float GetTextHeight()
        {
            return font.GetLineHeight(fontSize);
        }

        /// <summary>Height that all of the text needs at the area's width.</summary>
        public float GetRequiredHeight()
        {
            return ceTe.BelleTor.Text.LineBreaker.Default.Break(text, font, fontSize, width).Count * GetTextHeight();
        }

        internal override void Draw(XGraphics gfx)
        {
            XGraphicsState state = gfx.Save();
            gfx.IntersectClip(new XRect(x, Y, width, Height + 0.01));
            Label.DrawLines(gfx, text, font, fontSize, x, Y, width, Height, TextAlign.Left, VAlign.Top, RgbColor.Black, false);
            gfx.Restore(state);
        }
    }
}
