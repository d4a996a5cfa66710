// Stand-in for HtmlRenderer.HtmlRender: no HTML layout engine is at hand, so RenderToImage draws the HTML's text
// (parsed with HtmlAgilityPack; br and block elements break lines, table cells are spaced) word-wrapped in black on white with System.Drawing.
using System;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using HtmlAgilityPack;

namespace HtmlRenderer
{
    public static class HtmlRender
    {
        private static readonly string[] BlockElements = { "p", "div", "tr", "li", "table", "ul", "ol", "h1", "h2", "h3", "h4", "h5", "h6" };

        public static Image RenderToImage(string html, Size size)
        {
            var document = new HtmlDocument();
            document.LoadHtml(html ?? string.Empty);
            var text = new StringBuilder();
            AppendText(document.DocumentNode, text);
            var lines = text.ToString().Split('\n').Select(l => l.Trim()).Where(l => l.Length > 0);

            var image = new Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height));
            using (var graphics = Graphics.FromImage(image))
            using (var font = new Font(FontFamily.GenericSansSerif, 12f, GraphicsUnit.Pixel))
            {
                graphics.Clear(Color.White);
                // One 12-pixel font is used for all text, so headings, bold and font sizes don't
                // show, and images aren't drawn.
                graphics.DrawString(string.Join("\n", lines), font, Brushes.Black, new RectangleF(0, 0, image.Width, image.Height));
            }
            return image;
        }

        private static void AppendText(HtmlNode node, StringBuilder text)
        {
            if (node.NodeType == HtmlNodeType.Text)
            {
                text.Append(Regex.Replace(HtmlEntity.DeEntitize(node.InnerText), @"\s+", " "));
                return;
            }
            // Style elements are dropped along with script and head, so CSS has no effect here,
            // whereas HtmlRenderer applies it.
            if (node.NodeType == HtmlNodeType.Comment || node.Name == "script" || node.Name == "style" || node.Name == "head")
            {
                return;
            }
            var block = BlockElements.Contains(node.Name);
            if (block || node.Name == "br")
            {
                text.Append('\n');
            }
            foreach (var child in node.ChildNodes)
            {
                AppendText(child, text);
            }
            if (block)
            {
                text.Append('\n');
            }
            else if (node.Name == "td" || node.Name == "th")
            {
                text.Append(' ');
            }
        }
    }
}
