/*
 * Inline base64 data-URI images in an HTML string are turned into separate embedded parts for an
 * email. Each such img gets its src replaced by a cid reference, while its media type and base64
 * payload are stored under the img's position. The rewritten HTML and one MemoryStream-backed
 * EmbeddedContent per image are returned together, with each cid in the HTML matching a ContentId.
 */
using System;
using System.Collections.Generic;
using HtmlAgilityPack;

namespace Cimiratkitolto.Logic.Services.EmailSenderService.Implementation
{
    public class HtmlImageEmbeddedContentExtractor
    {
        public ExtractedHtmlDocument Extract(string htmlTextSource)
        {
            ExtractedHtmlDocument toReturn = new ExtractedHtmlDocument();

            HtmlDocument doc = new HtmlDocument();
            doc.LoadHtml(htmlTextSource);

            // i counts every img node, including skipped ones, so ids follow document position and
            // may have gaps: a linked image followed by a data image gives kep1.
            int i = 0;

            Dictionary<int, string> _images = new Dictionary<int, string>();
            Dictionary<int, string> _raw = new Dictionary<int, string>();

            // SelectNodes returns null when the document has no img, hence the null check.
            var imgs = doc.DocumentNode.SelectNodes("//img");

            if (imgs != null && imgs.Count > 0)
            {
                foreach (HtmlNode img in imgs)
                {
                    if (img.Attributes["src"] != null && !string.IsNullOrWhiteSpace(img.Attributes["src"].Value))
                    {
                        // Only the text before the first comma is tested, e.g.
                        // data:image/png;base64 from data:image/png;base64,AAAA.
                        string imgbase0 = img.Attributes["src"].Value.Split(',')[0];

                        if (imgbase0.ToUpper().StartsWith("DATA:") && imgbase0.ToUpper().EndsWith(";BASE64"))
                        {
                            // This skips the five characters of data: and stops at the last
                            // semicolon, giving image/png in that example.
                            string _ImgType = imgbase0.Substring(5, imgbase0.LastIndexOf(';') - 5);

                            _images.Add(i, _ImgType);
                            // Removing the header plus its comma leaves only the base64 payload.
                            _raw.Add(i, img.Attributes["src"].Value.Remove(0, imgbase0.Length + 1));

                            img.Attributes["src"].Value = string.Format("cid:kep{0}", i);
                        }
                    }

                    i++;
                }
            }

            htmlTextSource = doc.DocumentNode.OuterHtml;

            toReturn.HtmlContent = htmlTextSource;
            toReturn.MediaType = "text/html";
            toReturn.EmbeddedContents = new List<EmbeddedContent>();

            foreach (KeyValuePair<int, string> img in _images)
            {
                // A malformed payload makes FromBase64String throw here, after the HTML has
                // already been rewritten.
                byte[] b = Convert.FromBase64String(_raw[img.Key]);

                EmbeddedContent ec = new EmbeddedContent()
                {
                    ContentId = string.Format("kep{0}", img.Key),
                    ContentType = img.Value,
                    ContentStream = new System.IO.MemoryStream(b)
                };

                toReturn.EmbeddedContents.Add(ec);
            }

            return toReturn;
        }
    }

    public class ExtractedHtmlDocument
    {
        public string HtmlContent { get; set; }
        public string MediaType { get; set; }
        public List<EmbeddedContent> EmbeddedContents { get; set; }
    }

    public class EmbeddedContent
    {
        public string ContentId { get; set; }
        public string ContentType { get; set; }
        public System.IO.MemoryStream ContentStream { get; set; }
    }
}
