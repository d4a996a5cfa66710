// Stand-in for Telerik.Windows.Documents.FormatProviders.Html.HtmlFormatProvider: Import reads HTML with
// HtmlAgilityPack into paragraphs of text (block elements and <br> start a new one; script, style and head are skipped).
using System.Text;
using System.Text.RegularExpressions;
using HtmlAgilityPack;
using Telerik.Windows.Documents.Model;

namespace Telerik.Windows.Documents.FormatProviders.Html
{
    /// <summary>
    /// Telerik's provider builds a formatted document with styles, tables, lists, links and images,
    /// and can also export. This stub only imports, keeping the plain text of each paragraph, so
    /// all formatting and images are lost.
    /// </summary>
    public class HtmlFormatProvider
    {
        private static readonly string[] Blocks =
            { "p", "div", "br", "li", "tr", "table", "ul", "ol", "h1", "h2", "h3", "h4", "h5", "h6", "blockquote", "pre", "hr", "body" };

        public RadDocument Import(string input)
        {
            var html = new HtmlDocument();
            html.LoadHtml(input ?? "");
            var document = new RadDocument();
            var paragraph = new StringBuilder();
            AddText(html.DocumentNode, document, paragraph);
            EndParagraph(document, paragraph);
            return document;
        }

        private static void AddText(HtmlNode node, RadDocument document, StringBuilder paragraph)
        {
            switch (node.NodeType)
            {
                case HtmlNodeType.Text:
                    paragraph.Append(Regex.Replace(HtmlEntity.DeEntitize(((HtmlTextNode)node).Text), @"\s+", " "));
                    return;
                case HtmlNodeType.Comment:
                    return;
            }
            string name = node.Name.ToLowerInvariant();
            if (name == "script" || name == "style" || name == "head" || name == "title")
                return;
            bool block = System.Array.IndexOf(Blocks, name) >= 0;
            if (block)
                EndParagraph(document, paragraph);
            foreach (HtmlNode child in node.ChildNodes)
                AddText(child, document, paragraph);
            if (block)
                EndParagraph(document, paragraph);
            else if (name == "td" || name == "th")
                paragraph.Append('\t');
        }

        /// <summary>Closes the paragraph being read; white space is collapsed as a browser shows it.</summary>
        private static void EndParagraph(RadDocument document, StringBuilder paragraph)
        {
            string text = Regex.Replace(paragraph.ToString(), " {2,}", " ").Trim();
            paragraph.Clear();
            if (text.Length > 0)
                document.Paragraphs.Add(text);
        }
    }
}
