/*
 * Turns queued PdfPage objects into PDF bytes by walking each element's XML layout and adding
 * matching BelleTor page elements. The constructor registers the library license and creates an
 * empty Document. AddPage queues pages, and GenerateDocument converts them in order and then draws
 * the Document. GenerateImage dispatches on each XML child's name, fills |Name| placeholders from
 * the element's variable dictionary, converts millimetre coordinates to points with mmToPoint, and
 * recurses for conditional blocks. Tables that overflow create further pages through the ref page
 * parameter, so the caller adds the final page; fonts live in the shared FontStore and images are
 * cached per generator by path.
 */
using ceTe.BelleTor;
using ceTe.BelleTor.Imaging;
using ceTe.BelleTor.PageElements;
using ceTe.BelleTor.PageElements.BarCoding;
using ceTe.BelleTor.Text;
using HtmlRenderer;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;

namespace Cimiratkitolto.Logic.PdfTools
{
    /// <summary>
    /// Nyomtatáshoz PDF-et generál
    /// </summary>
    class PdfGenerator
    {
        /// <summary>
        /// The single BelleTor Document that GenerateDocument fills; overflowing tables also add
        /// their earlier pages to it directly from inside GenerateImage.
        /// </summary>
        private Document _document;
        /// <summary>
        /// Encoded JPEG data keyed by the resolved file path, so image and image_alairas elements
        /// pointing at the same file load and re-encode it only once for this generator.
        /// </summary>
        private Dictionary<string, JpegImageData> _imgCash;
        /// <summary>
        /// Pages queued by AddPage, converted in insertion order by GenerateDocument.
        /// </summary>
        private List<PdfPage> _pages;
        /// <summary>
        /// Chooses between the Unicode font variants and the embedded Arial set in GetFont, and
        /// decides whether LoadFonts tries the Windows Unicode font at all.
        /// </summary>
        private bool bUseUnicode;

        /// <summary>
        /// Dll -ek és a font-ok inicializálása
        /// </summary>
        /// <param name="_bUseUnicode">Unicode karaktereken kezelését igénybe kell -e venni</param>
        public PdfGenerator(bool _bUseUnicode)
        {
            bUseUnicode = _bUseUnicode;

            // The license is registered before InitDocument constructs the first Document.
            Document.AddLicense("YOUR-BELLETOR-LICENSE-KEY");

            _pages = new List<PdfPage>();
            // InitDocument replaces the list created just above with a fresh one, so a new
            // generator always starts with no pages, an empty image cache and a new Document.
            InitDocument();
        }

        public void AddPage(PdfPage pPage)
        {
            // Pages are only stored here; nothing is rendered until GenerateDocument runs.
            _pages.Add(pPage);
        }

        /// <summary>
        /// Creates the Document, page list and image cache together; it is called from the
        /// constructor, so each generator owns exactly one document and cache.
        /// </summary>
        private void InitDocument()
        {
            _document = new Document();
            _pages = new List<PdfPage>();
            _imgCash = new Dictionary<string, JpegImageData>();
        }

            /// <summary>
            /// Pdf elkészítése
            /// </summary>
        public byte[] GenerateDocument()
        {
            // Each queued PdfPage becomes one BelleTor page here, plus any continuation pages that
            // its tables add while overflowing.
            foreach (PdfPage vPage in _pages)
            {
                // The page size comes from the PdfPage; continuation pages created for overflowing
                // tables copy this same size.
                ceTe.BelleTor.Page vcPage = new ceTe.BelleTor.Page
                {
                    Dimensions=vPage.Dimensions
                };
                foreach (var item in vPage.Elemek)
                {
                    // Elements with NeedEltolas get 107 plus their own Eltolas added, in
                    // millimetres, to every y coordinate inside their XML; for example Eltolas 5
                    // gives a 112 mm shift, while other elements get 0.
                    var pEltolas = item.NeedEltolas ? 107+ item.Eltolas : 0;
                    // vcPage is passed by ref because an overflowing table replaces it with a new
                    // continuation page; the angle starts at 0 and is only applied to rectangles.
                    GenerateImage(item.ConfigXml.DocumentElement, item.Varaibles, ref vcPage, pEltolas, item.X, item.Y,0);
                }
                // Adds whatever page vcPage refers to now, which after an overflowing table is the
                // last continuation page rather than the one created above; the earlier pages of
                // that table were already added inside GenerateImage.
                _document.Pages.Add(vcPage);
            }
            // A fresh GUID is set as the document title on every call.
            _document.Title = Guid.NewGuid().ToString();
            // Draw renders the whole Document, including pages added directly by overflowing
            // tables, into the returned PDF bytes.
            return _document.Draw();
        }
        /// <summary>
        /// XML-ből elemek beolvasása és Page-re rajzolássa
        /// </summary>
        /// <param name="pNode">Elem neve</param>
        /// <param name="pVaribles">Változók listája</param>
        /// <param name="pPage">Az aktuális Page, amire a rajzolást készítjük</param>
        /// <param name="pEltolas">Elemek elcsúsztatása x azzal mmm-el jobbra x lehet ha negativ balra</param>
        /// <param name="pX">Elemek x koordinátájának elcsúsztatása</param>
        /// <param name="pY">Elemek y koordinátájának elcsúsztatása</param>
        private void GenerateImage(XmlNode pNode, Dictionary<string, object> pVaribles, ref ceTe.BelleTor.Page pPage,int pEltolas,int pX,int pY,int pAngle)
        {
            // Each direct child of pNode is matched by its lower-cased name, and unknown names are
            // skipped silently. Nested content is reached only through the then or else child of
            // an if element, which recurses with the same variables, offsets, angle and page
            // reference.
            foreach (XmlNode _item in pNode.ChildNodes)
            {
                // Any failure in one element is rethrown with that element's name in the message,
                // so a missing required attribute surfaces as an exception naming the element.
                // Nested if blocks add one prefix per level.
                try
                {
                    // XML comments in the layout are skipped before any name is checked.
                    if (_item.NodeType == XmlNodeType.Comment)
                    {
                        continue;
                    }
                    if (_item.Name.ToLower().Equals("rectangle"))
                    {
                        // x gets the pX shift and y gets pY plus pEltolas, all in millimetres
                        // before conversion, while width and height are converted without any
                        // shift. Example: x=10 and pX=5 give mmToPoint(15) = 42.525 points.
                        ceTe.BelleTor.PageElements.Rectangle _rec = new ceTe.BelleTor.PageElements.Rectangle(mmToPoint(Convert.ToSingle(_item.Attributes["x"].Value, CultureInfo.InvariantCulture) + pX),
                            mmToPoint(Convert.ToSingle(_item.Attributes["y"].Value, CultureInfo.InvariantCulture) + pY) + mmToPoint(pEltolas),
                            mmToPoint(Convert.ToSingle(_item.Attributes["width"].Value, CultureInfo.InvariantCulture)),
                            mmToPoint(Convert.ToSingle(_item.Attributes["height"].Value, CultureInfo.InvariantCulture)),
                            ceTe.BelleTor.RgbColor.Black
                            );
                        // Only the exact value "black" fills the rectangle black; any other or
                        // missing backgroundColor fills it white.
                        if (_item.Attributes["backgroundColor"] != null&&_item.Attributes["backgroundColor"].Value.Equals("black"))
                        {
                            _rec.FillColor = ceTe.BelleTor.RgbColor.Black;
                        }
                        else
                        {
                            _rec.FillColor = ceTe.BelleTor.RgbColor.White;
                        }
                        // GenerateDocument passes 0 and the if recursion forwards it unchanged, so
                        // in every call path shown rectangles are drawn with angle 0.
                        _rec.Angle = pAngle;
                        pPage.Elements.Add(_rec);
                    }
                    else if (_item.Name.ToLower().Equals("line"))
                    {
                        // Only the exact type "Dot" gives a dotted line; any other value, or a
                        // missing type, gives a solid line.
                        LineStyle rects = ceTe.BelleTor.LineStyle.Solid;
                        if (_item.Attributes["type"] != null && _item.Attributes["type"].Value.Equals("Dot"))
                        {
                            rects = ceTe.BelleTor.LineStyle.Dots;
                        }
                        // Both endpoints receive the same pX, pY and pEltolas shift before
                        // conversion to points; line_size is passed as the line width without
                        // millimetre conversion.
                        ceTe.BelleTor.PageElements.Line line = new ceTe.BelleTor.PageElements.Line(mmToPoint(Convert.ToSingle(_item.Attributes["x1"].Value, CultureInfo.InvariantCulture) + pX),
                            mmToPoint(Convert.ToSingle(_item.Attributes["y1"].Value, CultureInfo.InvariantCulture) + pY + pEltolas),
                            mmToPoint(Convert.ToSingle(_item.Attributes["x2"].Value, CultureInfo.InvariantCulture) + pX),
                            mmToPoint(Convert.ToSingle(_item.Attributes["y2"].Value, CultureInfo.InvariantCulture) + pY + pEltolas),
                            Convert.ToSingle(_item.Attributes["line_size"].Value, CultureInfo.InvariantCulture), ceTe.BelleTor.RgbColor.Black, rects);
                        pPage.Elements.Add(line);
                    }
                    else if (_item.Name.ToLower().Equals("text"))
                    {
                        // The label is created empty with zero size; its text, font size and
                        // bounds are set below, once placeholders are resolved and the bounding
                        // rectangle is known.
                        String pString = _item.Attributes["text"].Value;
                        ceTe.BelleTor.PageElements.Label vVFcim = new ceTe.BelleTor.PageElements.Label(pString, 0, 0, 0, 0);
                        // The font variant follows this node's bold and italic attributes through
                        // GetFont.
                        vVFcim.Font = GetFont(_item);
                        // Unrecognised valign or align values leave the label's default alignment
                        // in place.
                        if (_item.Attributes["valign"] != null)
                        {
                            switch (_item.Attributes["valign"].Value.ToLower())
                            {
                                case "bottom":
                                    vVFcim.VAlign = ceTe.BelleTor.VAlign.Bottom;
                                    break;
                                case "top":
                                    vVFcim.VAlign = ceTe.BelleTor.VAlign.Top;
                                    break;
                                case "center":
                                    vVFcim.VAlign = ceTe.BelleTor.VAlign.Center;
                                    break;
                            }
                        }
                        if (_item.Attributes["align"] != null)
                        {
                            switch (_item.Attributes["align"].Value.ToLower())
                            {
                                case "right":
                                    vVFcim.Align = ceTe.BelleTor.TextAlign.Right;
                                    break;
                                case "center":
                                    vVFcim.Align = ceTe.BelleTor.TextAlign.Center;
                                    break;
                                case "left":
                                    vVFcim.Align = ceTe.BelleTor.TextAlign.Left;
                                    break;
                            }
                        }
                        if (_item.Attributes["type"] != null)
                        {
                            // Only type "Varible" triggers substitution, and only the first |Name|
                            // placeholder in the text is resolved: "Total: |Sum| Ft" with Sum=100
                            // becomes "Total: 100 Ft".
                            if (_item.Attributes["type"].Value.Equals("Varible"))
                            {
                                // Splitting on '|' and taking index 1 reads the name between the
                                // first two pipes; a text without any pipe throws here and is
                                // reported through the catch below.
                                var vVarible = pString.Split(char.Parse("|"))[1];
                                // A missing, null or empty value takes one of two paths. With
                                // EmptyIfNullOrEmpty="true" the whole text, surrounding words
                                // included, becomes empty; otherwise only the placeholder is
                                // removed, so "Total: |Sum| Ft" becomes "Total:  Ft".
                                if (pVaribles.ContainsKey(vVarible)&&pVaribles[vVarible]!=null && !string.IsNullOrEmpty(pVaribles[vVarible].ToString()))
                                {
                                    pString = pString.Replace(string.Format("|{0}|",vVarible), pVaribles[vVarible].ToString());
                                }else if(_item.Attributes["EmptyIfNullOrEmpty"]!=null && _item.Attributes["EmptyIfNullOrEmpty"].Value.ToLower().Equals("true"))
                                {
                                    pString = string.Empty;
                                }else
                                {
                                    pString = pString.Replace(string.Format("|{0}|", vVarible), string.Empty);
                                }
                            }
                        }
                        // The text is assigned only after substitution, so the label shows the
                        // resolved string.
                        vVFcim.Text = pString;
                        if (_item.Attributes["color"] != null)
                        {
                            // Only "white" is recognised; any other color value keeps the default
                            // text color.
                            if (_item.Attributes["color"].Value.Equals("white"))
                            {
                                vVFcim.TextColor = ceTe.BelleTor.RgbColor.White;
                            }
                        }
                        var _underLine = _item.Attributes["under_line"] != null && _item.Attributes["under_line"].Value.ToLower().Equals("true");
                        // A nested rectangle child gives explicit bounds. Without it, the bounds
                        // start at the x and y attributes and take the measured text width at the
                        // given size as width and the size as height, each run through mmToPoint.
                        var _rectangleNode = _item.SelectSingleNode("rectangle");
                        ceTe.BelleTor.PageElements.Rectangle _rectangle = null;
                        // size is required on every text element because it feeds both the font
                        // size and the fallback bounds.
                        var _size = Convert.ToSingle(_item.Attributes["size"].Value, CultureInfo.InvariantCulture);
                        if (_rectangleNode != null)
                        {
                            _rectangle = GetRectangle(_rectangleNode, pX, pY, pEltolas);
                        }
                        else
                        {
                            var _x = mmToPoint(Convert.ToSingle(_item.Attributes["x"].Value, CultureInfo.InvariantCulture) + pX);
                            var _y = mmToPoint(Convert.ToSingle(_item.Attributes["y"].Value, CultureInfo.InvariantCulture) + pY + pEltolas);
                            _rectangle = new ceTe.BelleTor.PageElements.Rectangle(_x, _y, mmToPoint(vVFcim.Font.GetTextWidth(pString, _size)), mmToPoint(_size));
                        }
                        var vVFAngle = 0f;
                        if (_item.Attributes["angle"] != null)
                        {
                            // TryParse uses the current culture and leaves the angle at 0 when the
                            // attribute cannot be parsed.
                            float.TryParse(_item.Attributes["angle"].Value, out vVFAngle);
                        }
                        vVFcim.Angle = vVFAngle;
                        vVFcim.FontSize = _size;
                        vVFcim.X = _rectangle.X;
                        vVFcim.Y = _rectangle.Y;
                        vVFcim.Width = _rectangle.Width;
                        vVFcim.Height = _rectangle.Height;
                        // Underlining depends on the angle: at 0 a separate thin line is drawn
                        // below the text, otherwise the label's own Underline flag is set.
                        if (_underLine)
                        {
                            if (vVFcim.Angle == 0)
                            {
                                float lfX1 = vVFcim.X;
                                // The line sits 1.2 points below Y plus the font size and spans
                                // the measured text width; for example Y=100 and size 10 put it at
                                // y=111.2.
                                float lfY1 = vVFcim.Y + vVFcim.FontSize + 1.2f;
                                float lfX2 = vVFcim.X + vVFcim.Font.GetTextWidth(pString, _size);
                                float lfY2 = vVFcim.Y + vVFcim.FontSize + 1.2f;

                                float lfX3 = lfX1;
                                float lfY3 = lfY1;

                                // These formulas rotate the end point around the start point by
                                // the label angle. This branch runs only at angle 0, where cos is
                                // 1 and sin is 0, so the end point equals (lfX2, lfY2).
                                float lfX4 = (float)((lfX2 - lfX1) * Math.Cos(vVFcim.Angle * (Math.PI / 180)) - (lfY2 - lfY1) * Math.Sin(vVFcim.Angle * (Math.PI / 180)) + lfX1);
                                float lfY4 = (float)((lfX2 - lfX1) * Math.Sin(vVFcim.Angle * (Math.PI / 180)) + (lfY2 - lfY1) * Math.Cos(vVFcim.Angle * (Math.PI / 180)) + lfY1);

                                // A 0.4 point line is added to the page as its own element, before
                                // the label itself.
                                var _UnderLine = new ceTe.BelleTor.PageElements.Line(lfX3, lfY3, lfX4, lfY4,0.4f);
                                pPage.Elements.Add(_UnderLine);
                            }
                            else
                            {
                                vVFcim.Underline = true;
                            }
                        }
                        pPage.Elements.Add(vVFcim);
                    }
                    else if (_item.Name.ToLower().Equals("textareagroup"))
                    {
                        // textareagroup stacks its textarea children from top to bottom inside one
                        // rectangle and adds them to the page as a single group.
                        ceTe.BelleTor.PageElements.Group textGroup = new ceTe.BelleTor.PageElements.Group();
                        var rect = GetRectangle(_item, pX, pY, pEltolas);
                        // _nextY tracks where the next text area starts, beginning at the group's
                        // top edge.
                        var _nextY = rect.Y;
                        foreach (XmlNode unit in _item.SelectNodes("textarea"))
                        {
                            // Each textarea resolves its first |Name| placeholder with the same
                            // rules as text elements, including EmptyIfNullOrEmpty.
                            var text = unit.Attributes["text"].Value;
                            if (unit.Attributes["type"] != null)
                            {
                                if (unit.Attributes["type"].Value.Equals("Varible"))
                                {
                                    var vVarible = text.Split(char.Parse("|"))[1];
                                    if (pVaribles.ContainsKey(vVarible)&& pVaribles[vVarible] != null&&!string.IsNullOrEmpty(pVaribles[vVarible].ToString()))
                                    {
                                        text = text.Replace(string.Format("|{0}|", vVarible), pVaribles[vVarible].ToString());
                                    }else if(unit.Attributes["EmptyIfNullOrEmpty"]!=null && unit.Attributes["EmptyIfNullOrEmpty"].Value.ToLower().Equals("true"))
                                    {
                                        text = string.Empty;
                                    }else
                                    {
                                        text = text.Replace(string.Format("|{0}|", vVarible), string.Empty);
                                    }
                                }
                            }
                            var textSize= Convert.ToSingle(unit.Attributes["size"].Value, CultureInfo.InvariantCulture);
                            // maxline defaults to one line when the attribute is absent.
                            var maxLine = unit.Attributes["maxline"] != null ? float.Parse(unit.Attributes["maxline"].Value) : 1;
                            // Each area spans the full group width and starts with a height and
                            // leading equal to its text size.
                            var inhalt = new ceTe.BelleTor.PageElements.TextArea(text, rect.X, _nextY, rect.Width, textSize, GetFont(unit), textSize);
                            // The height is the required height capped at maxLine lines. With a
                            // line height of 10 and maxline 2, an area needing 35 becomes 20 high
                            // and the rest is cut off, while one needing 15 stays 15.
                            inhalt.Height = inhalt.GetRequiredHeight() > inhalt.GetTextHeight()* maxLine ? inhalt.GetTextHeight() * maxLine : inhalt.GetRequiredHeight();
                            _nextY = _nextY + inhalt.Height;
                            textGroup.Add(inhalt);
                        }
                        // rect.Height - (_nextY - rect.Y) is the space left below the stacked
                        // areas. When at least 9 points remain, every area moves down by 9; for
                        // example a 60 high group whose areas total 45 leaves 15, so all of them
                        // shift.
                        if (rect.Height - _nextY + rect.Y >= 9)
                        {
                            foreach (ceTe.BelleTor.PageElements.TextArea unit in textGroup)
                            {
                                unit.Y = unit.Y + 9;
                            }
                        }
                        // The group is added even when it contains no text areas.
                        pPage.Elements.Add(textGroup);
                    }
                    else if (_item.Name.ToLower().Equals("html"))
                    {
                        // html requires a rectangle child, and its value attribute names, once the
                        // pipes are stripped, a variable whose string is the HTML; a missing key
                        // throws.
                        var _rec = GetRectangle(_item.SelectSingleNode("rectangle"), pX, pY, pEltolas);
                        var _htmlTemplateName = _item.Attributes["value"].Value;
                        var _htmlText = pVaribles[_htmlTemplateName.Replace("|", string.Empty)].ToString();
                        // The HTML is rendered at a fixed width of 600 pixels, with a height that
                        // keeps the rectangle's aspect ratio. For example a 100×50 rectangle gives
                        // a 600×300 image, which is then stretched to fill the rectangle.
                        var _imgWith = 600;
                        var _imgheight = (int)(_imgWith * (_rec.Height / _rec.Width));
                        Size HtmlImageSize = new Size(_imgWith, _imgheight);
                        var _img = HtmlRender.RenderToImage(_htmlText, HtmlImageSize);
                        ceTe.BelleTor.PageElements.Image _pdfImage = new ceTe.BelleTor.PageElements.Image(new BitmapImageData(new Bitmap(_img)), _rec.X, _rec.Y) { Width = _rec.Width };
                        _pdfImage.Height = _rec.Height;
                        pPage.Elements.Add(_pdfImage);
                    }
                    else if (_item.Name.ToLower().Equals("image"))
                    {
                        // |AppPath| in the path is replaced with the install path, and the
                        // resulting string is also the cache key.
                        var _imgPath = _item.Attributes["path"].Value.Replace("|AppPath|", Cimiratkitolto.Model.Infrastructure.ApplicationInstallPath);
                        var _rec = GetRectangle(_item.SelectSingleNode("rectangle"), pX, pY, pEltolas);
                        ceTe.BelleTor.PageElements.Image _pdfImage = null;
                        // Cached JpegImageData is reused; otherwise the file is loaded, re-encoded
                        // as JPEG into memory and stored for later elements with the same path.
                        if (_imgCash.ContainsKey(_imgPath))
                        {
                            _pdfImage = new ceTe.BelleTor.PageElements.Image(_imgCash[_imgPath], _rec.X, _rec.Y) { Width = _rec.Width };
                            _pdfImage.Height = _rec.Height;
                        }
                        else
                        {
                            var img = new Bitmap(_imgPath);
                            using (var ms = new MemoryStream())
                            {
                                // Saving as JPEG lets any format Bitmap can read be embedded
                                // through JpegImageData.
                                img.Save(ms, ImageFormat.Jpeg);
                                var jpegImageData = new ceTe.BelleTor.Imaging.JpegImageData(ms);
                                _pdfImage = new ceTe.BelleTor.PageElements.Image(jpegImageData, _rec.X, _rec.Y) { Width = _rec.Width };
                                _pdfImage.Height = _rec.Height;
                                _imgCash.Add(_imgPath, jpegImageData);
                            }
                        }
                        pPage.Elements.Add(_pdfImage);
                    }
                    else if (_item.Name.ToLower().Equals("image_alairas"))
                    {
                        // The path attribute must contain a |Name| placeholder; only that
                        // variable's value is used as the file path, and any text around the
                        // placeholder is dropped.
                        var _imgPath = _item.Attributes["path"].Value;
                        var _imgKey = _imgPath.Split(char.Parse("|"))[1];
                        _imgPath = "";
                        if(pVaribles.ContainsKey(_imgKey)&&pVaribles[_imgKey] != null && !string.IsNullOrEmpty(pVaribles[_imgKey].ToString()))
                        {
                            _imgPath = pVaribles[_imgKey].ToString();
                        }
                        // When the variable is absent, null or empty, nothing is drawn and the
                        // rectangle child is never read.
                        if (_imgPath != "")
                        {
                            var _rec = GetRectangle(_item.SelectSingleNode("rectangle"), pX, pY, pEltolas);
                            ceTe.BelleTor.PageElements.Image _pdfImage = null;
                            if (_imgCash.ContainsKey(_imgPath))
                            {
                                _pdfImage = new ceTe.BelleTor.PageElements.Image(_imgCash[_imgPath], _rec.X, _rec.Y) { Width = _rec.Width };
                                _pdfImage.Height = _rec.Height;
                            }
                            else
                            {
                                var img = new Bitmap(_imgPath);
                                using (var ms = new MemoryStream())
                                {
                                    img.Save(ms, ImageFormat.Jpeg);
                                    var jpegImageData = new ceTe.BelleTor.Imaging.JpegImageData(ms);
                                    _pdfImage = new ceTe.BelleTor.PageElements.Image(jpegImageData, _rec.X, _rec.Y) { Width = _rec.Width };
                                    _pdfImage.Height = _rec.Height;
                                    _imgCash.Add(_imgPath, jpegImageData);
                                }
                            }
                            pPage.Elements.Add(_pdfImage);
                        }
                    }
                    else if (_item.Name.ToLower().Equals("qr_code"))
                    {
                        // The image comes from the fixed variable key "QrKod"; a missing key
                        // throws, and a value that is not a Bitmap becomes null.
                        System.Drawing.Image image = pVaribles["QrKod"] as Bitmap;
                        var rec = GetRectangle(_item.SelectSingleNode("rectangle"), pX, pY, pEltolas);
                        using (Bitmap bm = new Bitmap(image.Width, image.Height))
                        {
                            using (Graphics gr = Graphics.FromImage(bm))
                            {
                                // Drawing the source onto a white-cleared bitmap of the same size
                                // turns transparent pixels white before JPEG encoding, since JPEG
                                // has no alpha channel.
                                gr.Clear(System.Drawing.Color.White);
                                gr.DrawImageUnscaled(image, 0, 0);
                            }

                            using (var memoryStream = new MemoryStream())
                            {
                                bm.Save(memoryStream, ImageFormat.Jpeg);

                                var jpegImageData = new ceTe.BelleTor.Imaging.JpegImageData(memoryStream);
                                var _pdfImage = new ceTe.BelleTor.PageElements.Image(jpegImageData,rec.X, rec.Y) { Width = rec.Width };
                                _pdfImage.Height = rec.Height;
                                pPage.Elements.Add(_pdfImage);
                            }
                        }
                    }
                    else if (_item.Name.ToLower().Equals("bar_code"))
                    {
                        // The type attribute is required and matched case-sensitively; a type
                        // other than the three handled here draws nothing.
                        if (_item.Attributes["type"].Value.Equals("Code128"))
                        {

                            // value holds a placeholder; removing the pipes leaves the variable
                            // name, which must exist in pVaribles or the lookup below throws.
                            var text = _item.Attributes["value"].Value.Replace("|", "");
                            var vVFZVonalkodangle = 0f;
                            var vVFZVonalkodXDimension = 1f;
                            if (_item.Attributes["angle"] != null)
                            {
                                float.TryParse(_item.Attributes["angle"].Value, out vVFZVonalkodangle);
                            }
                            var vVFZVonalkodText = false;
                            if (_item.Attributes["show_text"] != null)
                            {
                                bool.TryParse(_item.Attributes["show_text"].Value, out vVFZVonalkodText);
                            }
                            if (_item.Attributes["xdim"] != null)
                            {
                                float.TryParse(_item.Attributes["xdim"].Value, out vVFZVonalkodXDimension);
                            }
                            text = pVaribles[text].ToString();
                            // An empty variable value draws no barcode at all.
                            if (!string.IsNullOrEmpty(text))
                            {
                                var rec = GetRectangle(_item.SelectSingleNode("rectangle"), pX, pY, pEltolas);
                                var vVFZacskoVonalkod = new ceTe.BelleTor.PageElements.BarCoding.Code128(text, rec.X, rec.Y, rec.Height);
                                vVFZacskoVonalkod.XDimensionMils = 15F;//15
                                vVFZacskoVonalkod.LookAhead = 0;
                                vVFZacskoVonalkod.FontSize = 8;
                                // A parsed xdim of 0 falls back to 1, the same as a missing or
                                // unparsable xdim.
                                vVFZacskoVonalkod.XDimension = vVFZVonalkodXDimension != 0 ? vVFZVonalkodXDimension : 1;
                                vVFZacskoVonalkod.ShowText = vVFZVonalkodText;
                                vVFZacskoVonalkod.Angle = vVFZVonalkodangle;
                                // Alignment uses the symbol's own width. With rec.X=50,
                                // rec.Width=200 and a 120 wide symbol, right gives X=130 and
                                // center gives X=90. A symbol at least as wide as the rectangle
                                // stays at rec.X, as it does for left or any other value.
                                var vWidth = vVFZacskoVonalkod.GetSymbolWidth();
                                if (_item.Attributes["align"] != null)
                                {
                                    switch (_item.Attributes["align"].Value.ToLower())
                                    {
                                        case "left":
                                            break;
                                        case "right":
                                            if (vWidth < rec.Width)
                                                vVFZacskoVonalkod.X = rec.X + rec.Width - vWidth;
                                            break;
                                        case "center":
                                            if (vWidth < rec.Width)
                                                vVFZacskoVonalkod.X = rec.X + (rec.Width - vWidth) / 2;
                                            break;
                                    }
                                }
                                pPage.Elements.Add(vVFZacskoVonalkod);
                            }
                        }
                        else if (_item.Attributes["type"].Value.Equals("Ean128"))
                        {
                            var text = _item.Attributes["value"].Value.Replace("|", "");
                            var vVFZVonalkodangle = 0f;
                            if (_item.Attributes["angle"] != null)
                            {
                                float.TryParse(_item.Attributes["angle"].Value, out vVFZVonalkodangle);
                            }
                            var vVFZVonalkodText = false;
                            if (_item.Attributes["show_text"] != null)
                            {
                                bool.TryParse(_item.Attributes["show_text"].Value, out vVFZVonalkodText);
                            }
                            text = pVaribles[text].ToString();
                            if (!string.IsNullOrEmpty(text))
                            {
                                var rec = GetRectangle(_item.SelectSingleNode("rectangle"), pX, pY, pEltolas);
                                var vVFZacskoVonalkod = new ceTe.BelleTor.PageElements.BarCoding.Code128(text, rec.X, rec.Y, rec.Height);
                                vVFZacskoVonalkod.XDimensionMils = 15F;//15
                                vVFZacskoVonalkod.LookAhead = 0;
                                // This matches the Code128 branch except that the UCC/EAN-128 flag
                                // is set and the x-dimension is fixed at 1, with no xdim attribute
                                // read.
                                vVFZacskoVonalkod.IsUCCEAN128 = true;
                                vVFZacskoVonalkod.FontSize = 8;
                                vVFZacskoVonalkod.XDimension = 1;
                                vVFZacskoVonalkod.ShowText = vVFZVonalkodText;
                                vVFZacskoVonalkod.Angle = vVFZVonalkodangle;
                                var vWidth = vVFZacskoVonalkod.GetSymbolWidth();
                                if (_item.Attributes["align"] != null)
                                {
                                    switch (_item.Attributes["align"].Value.ToLower())
                                    {
                                        case "left":
                                            break;
                                        case "right":
                                            if (vWidth < rec.Width)
                                                vVFZacskoVonalkod.X = rec.X + rec.Width - vWidth;
                                            break;
                                        case "center":
                                            if (vWidth < rec.Width)
                                                vVFZacskoVonalkod.X = rec.X + (rec.Width - vWidth) / 2;
                                            break;
                                    }
                                }
                                pPage.Elements.Add(vVFZacskoVonalkod);
                            }
                        }
                        else if (_item.Attributes["type"].Value.Equals("QrCode"))
                        {

                            var text = _item.Attributes["value"].Value.Replace("|", "");
                            var vVFZVonalkodangle = 0f;
                            if (_item.Attributes["angle"] != null)
                            {
                                float.TryParse(_item.Attributes["angle"].Value, out vVFZVonalkodangle);
                            }
                            var vVFZVonalkodText = false;
                            if (_item.Attributes["show_text"] != null)
                            {
                                bool.TryParse(_item.Attributes["show_text"].Value, out vVFZVonalkodText);
                            }
                            text = pVaribles[text].ToString();
                            if (!string.IsNullOrEmpty(text))
                            {
                                var rec = GetRectangle(_item.SelectSingleNode("rectangle"), pX, pY, pEltolas);
                                // QR codes use byte encoding, medium error correction and version
                                // 5, take no alignment, and are placed at the rectangle's top-left
                                // corner; only the rectangle's position is used.
                                var vVFZacskoVonalkod = new ceTe.BelleTor.PageElements.BarCoding.QrCode(text, rec.X, rec.Y, QrCodeEncoding.Byte, QrCodeErrorCorrectionLevel.Medium, QrCodeVersion.Version05);
                                vVFZacskoVonalkod.XDimensionMils = 15F;//15
                                vVFZacskoVonalkod.Angle = vVFZVonalkodangle;
                                pPage.Elements.Add(vVFZacskoVonalkod);
                            }
                        }
                    }
                    else if (_item.Name.ToLower().Equals("circle"))
                    {
                        // x and y, with their offsets, are the position passed to Circle, and half
                        // the converted diameter is passed as the radius; line_size becomes the
                        // border width without conversion.
                        var _x = mmToPoint(float.Parse(_item.Attributes["x"].Value) + pX);
                        var _y = mmToPoint(float.Parse(_item.Attributes["y"].Value) + pY + pEltolas);
                        var _diameter = mmToPoint(float.Parse(_item.Attributes["diameter"].Value));
                        var _circle = new ceTe.BelleTor.PageElements.Circle(_x, _y, _diameter / 2);
                        _circle.BorderWidth = Convert.ToSingle(_item.Attributes["line_size"].Value, CultureInfo.InvariantCulture);
                        pPage.Elements.Add(_circle);
                    }
                    else if (_item.Name.ToLower().Equals("if"))
                    {
                        // OPERATOR, LEFT and RIGHT are required. An operand written as |Name| is
                        // replaced by that variable's string value, and a missing key throws.
                        var _operator = _item.Attributes["OPERATOR"].Value;
                        var _left = _item.Attributes["LEFT"].Value;
                        var _right = _item.Attributes["RIGHT"].Value;
                        if (_left.StartsWith("|") & _left.EndsWith("|"))
                        {
                            _left = pVaribles[_left.Replace("|", "")].ToString();
                        }
                        if (_right.StartsWith("|") & _right.EndsWith("|"))
                        {
                            _right = pVaribles[_right.Replace("|", "")].ToString();
                        }
                        var _res = string.Empty;
                        // "Contains" and "=" both compare case-sensitively; any other operator
                        // leaves _res empty.
                        switch (_operator)
                        {
                            case "Contains":
                                if (_left.Contains(_right))
                                {
                                    _res = "then";
                                }
                                else
                                {
                                    _res = "else";
                                }
                                break;
                            case "=":
                                if (_left.Equals(_right))
                                {
                                    _res = "then";
                                }
                                else
                                {
                                    _res = "else";
                                }
                                break;
                        }
                        // The chosen then or else child's own children are rendered recursively
                        // onto the same page with the same offsets; when that branch is missing,
                        // nothing is rendered.
                        if (_item.SelectSingleNode(_res) != null)
                        {
                            GenerateImage(_item.SelectSingleNode(_res), pVaribles, ref pPage,pEltolas,pX,pY,pAngle);
                        }
                    }
                    else if (_item.Name.ToLower().Equals("table"))
                    {
                        // The table rectangle comes from the table node itself. The table height
                        // reaches down to 20 points above the page bottom, and rows that do not
                        // fit become overflow.
                        var _rec = GetRectangle(_item, pX, pY, pEltolas);
                        var _tbl = new ceTe.BelleTor.PageElements.Table2(mmToPoint(_rec.X), mmToPoint(_rec.Y), _rec.Width, pPage.Dimensions.Height - mmToPoint(_rec.Y) - 20);
                        var _nextY = _tbl.Y;
                        // Default font, border, size and alignment are set on CellDefault before
                        // any cells are added.
                        FormatCeteTable(_item, _tbl);
                        // The columns and rows children are both required. Only column and row
                        // elements are used, and their widths and heights are passed as given,
                        // without mmToPoint.
                        foreach (XmlNode unit in _item.SelectSingleNode("columns").ChildNodes)
                        {
                            if (unit.Name.ToLower().Equals("column"))
                            {
                                _tbl.Columns.Add(float.Parse(unit.Attributes["width"].Value));
                            }
                        }
                        foreach (XmlNode unit in _item.SelectSingleNode("rows").ChildNodes)
                        {
                            if (unit.Name.ToLower().Equals("row"))
                            {
                                var row = _tbl.Rows.Add(float.Parse(unit.Attributes["height"].Value));
                                foreach (XmlNode _cell in unit.SelectSingleNode("cells").ChildNodes)
                                {
                                    if (_cell.Name.ToLower().Equals("cell"))
                                    {
                                        // Static cell text is used exactly as written, with no
                                        // placeholder substitution, unlike simple_table.
                                        var _pdfCell = row.Cells.Add(_cell.Attributes["text"].Value);
                                        if (_cell.Attributes["RowSpan"] != null)
                                        {
                                            _pdfCell.RowSpan = int.Parse(_cell.Attributes["RowSpan"].Value);

                                        }
                                        if (_cell.Attributes["ColumnSpan"] != null)
                                        {
                                            _pdfCell.ColumnSpan = int.Parse(_cell.Attributes["ColumnSpan"].Value);
                                        }
                                    }
                                }
                                _nextY += row.Height;
                            }
                        }
                        #region DataTemplate
                        // The property attribute of data_template names a DataTable variable. Its
                        // rows are appended after the static rows, one table row per DataRow, with
                        // a default height of 15 unless a height attribute is given.
                        var _dataTemplate = _item.SelectSingleNode("data_template");
                        if (_dataTemplate != null)
                        {
                            DataTable _pdfData = pVaribles[_dataTemplate.Attributes["property"].Value.Replace("|", "")] as DataTable;
                            var vRowHeight = 15f;
                            if (_dataTemplate.Attributes["height"] != null)
                            {
                                vRowHeight = float.Parse(_dataTemplate.Attributes["height"].Value);
                            }
                            foreach (DataRow _row in _pdfData.Rows)
                            {
                                var row = _tbl.Rows.Add(vRowHeight);
                                foreach (DataColumn _item2 in _pdfData.Columns)
                                {
                                    // Null or DBNull fields become empty cells; other values are
                                    // cast to string.
                                    if (_row[_item2] != null && !_row.IsNull(_item2))
                                    {
                                        var _val = ((string)_row[_item2]);
                                        // A value starting with "CODE128:" becomes a Code128
                                        // barcode of the text after that 8-character prefix, so
                                        // "CODE128:ABC123" encodes "ABC123".
                                        if (_val.StartsWith("CODE128:"))
                                        {
                                            var _code128 = new ceTe.BelleTor.PageElements.BarCoding.Code128(_val.Substring(8), 10, 10, 40);
                                            _code128.XDimensionMils = 15F;//15
                                            _code128.LookAhead = 0;
                                            _code128.FontSize = 8;
                                            _code128.XDimension = 1;
                                            _code128.ShowText = true;
                                            _code128.Angle = 0;
                                            row.Cells.Add(_code128);
                                        }
                                        else
                                        {
                                            row.Cells.Add(_val);
                                        }
                                    }
                                    else
                                    {
                                        row.Cells.Add(string.Empty);
                                    }
                                }
                            }
                            bool testAct = true;
                            // On the first pass the table goes onto the current page. If rows
                            // remain, that page is added to the Document and a new page of the
                            // same size takes the overflow, repeating while rows keep overflowing.
                            // The last page is not added here: pPage is left pointing at it, and
                            // because pPage is a ref parameter, GenerateDocument adds it. Later
                            // elements in the same XML are also drawn onto that last page.
                            do//add rows on page overflow
                            {
                                if (testAct)
                                {
                                    pPage.Elements.Add(_tbl);
                                    _tbl = _tbl.GetOverflowRows();
                                    if (_tbl == null)
                                    {
                                        // continue in a do-while jumps to the condition, which is
                                        // now false, so the loop ends with pPage unchanged.
                                        continue;
                                    }
                                    _document.Pages.Add(pPage);
                                }
                                PageDimensions _dimensions = pPage.Dimensions;
                                pPage = new ceTe.BelleTor.Page();
                                // Continuation pages leave 20 points at the top and 20 at the
                                // bottom; a page 842 points high gives a table height of 802.
                                _tbl.Y = 20;
                                _tbl.Height = _dimensions.Height - 40;
                                pPage.Elements.Add(_tbl);
                                pPage.Dimensions = _dimensions;
                                testAct = false;
                                _tbl = _tbl.GetOverflowRows();
                                if (_tbl != null)
                                {
                                    _document.Pages.Add(pPage);
                                }
                            } while (_tbl != null);
                        }
                        #endregion
                    }
                    else if (_item.Name.ToLower().Equals("simple_table"))
                    {
                        var _rec = GetRectangle(_item, pX, pY, pEltolas);
                        var _tbl = new ceTe.BelleTor.PageElements.Table2(mmToPoint(_rec.X), mmToPoint(_rec.Y), _rec.Width, pPage.Dimensions.Height - mmToPoint(_rec.Y) - 20);
                        var _nextY = _tbl.Y;
                        FormatCeteTable(_item, _tbl);
                        foreach (XmlNode unit in _item.SelectSingleNode("columns").ChildNodes)
                        {
                            if (unit.Name.ToLower().Equals("column"))
                            {
                                _tbl.Columns.Add(float.Parse(unit.Attributes["width"].Value));
                            }
                        }
                        foreach (XmlNode unit in _item.SelectSingleNode("rows").ChildNodes)
                        {
                            if (unit.Name.ToLower().Equals("row"))
                            {
                                var row = _tbl.Rows.Add(float.Parse(unit.Attributes["height"].Value));
                                foreach (XmlNode _cell in unit.SelectSingleNode("cells").ChildNodes)
                                {
                                    if (_cell.Name.ToLower().Equals("cell"))
                                    {
                                        // Each cell resolves its first |Name| placeholder. A
                                        // missing or empty value just removes the placeholder,
                                        // since EmptyIfNullOrEmpty is not read here.
                                        var text = _cell.Attributes["text"].Value;
                                        if (text.Contains("|"))
                                        {
                                            var vVarible = text.Split(char.Parse("|"))[1];
                                            if (pVaribles.ContainsKey(vVarible) && pVaribles[vVarible] != null && !string.IsNullOrEmpty(pVaribles[vVarible].ToString()))
                                            {
                                                text = text.Replace(string.Format("|{0}|", vVarible), pVaribles[vVarible].ToString());
                                            }
                                            else
                                            {
                                                text = text.Replace(string.Format("|{0}|", vVarible), string.Empty);
                                            }
                                        }
                                        var _pdfCell = row.Cells.Add(text);
                                        if (_cell.Attributes["RowSpan"] != null)
                                        {
                                            _pdfCell.RowSpan = int.Parse(_cell.Attributes["RowSpan"].Value);

                                        }
                                        if (_cell.Attributes["ColumnSpan"] != null)
                                        {
                                            _pdfCell.ColumnSpan = int.Parse(_cell.Attributes["ColumnSpan"].Value);
                                        }
                                    }
                                }
                                _nextY += row.Height;
                            }
                        }
                        // This works like the overflow loop in table, but runs whenever a
                        // simple_table is drawn, because there is no data template to gate it.
                        bool testAct = true;
                        do//add rows on page overflow
                        {
                            if (testAct)
                            {
                                pPage.Elements.Add(_tbl);
                                _tbl = _tbl.GetOverflowRows();
                                if (_tbl == null)
                                {
                                    continue;
                                }
                                _document.Pages.Add(pPage);
                            }
                            PageDimensions _dimensions = pPage.Dimensions;
                            pPage = new ceTe.BelleTor.Page();
                            _tbl.Y = 20;
                            _tbl.Height = _dimensions.Height - 40;
                            pPage.Elements.Add(_tbl);
                            pPage.Dimensions = _dimensions;
                            testAct = false;
                            _tbl = _tbl.GetOverflowRows();
                            if (_tbl != null)
                            {
                                _document.Pages.Add(pPage);
                            }
                        } while (_tbl != null);
                    }
                }
                catch(Exception E)
                {
                    // The original exception is kept as the inner exception, so the full stack and
                    // message survive below the element-name prefix.
                    throw new Exception(string.Format("xml:{0} Message:{1}", _item.Name, E.Message), E);
                }
            }
        }

        /// <summary>
        /// Copies the table node's font, border_width, size, valign and align into the table's
        /// CellDefault. Only the font is always set; each other setting is applied only when its
        /// attribute is present and recognised.
        /// </summary>
        private void FormatCeteTable(XmlNode node, ceTe.BelleTor.PageElements.Table2 tbl)
        {
            tbl.CellDefault.Font = GetFont(node);
            if (node.Attributes["border_width"] != null)
            {
                tbl.CellDefault.Border.Width = Convert.ToSingle(node.Attributes["border_width"].Value, CultureInfo.InvariantCulture);
            }
            if (node.Attributes["size"] != null)
            {
                tbl.CellDefault.FontSize = Convert.ToSingle(node.Attributes["size"].Value, CultureInfo.InvariantCulture);
            }
            if (node.Attributes["valign"] != null)
            {
                switch (node.Attributes["valign"].Value.ToLower())
                {
                    case "bottom":
                        tbl.CellDefault.VAlign = ceTe.BelleTor.VAlign.Bottom;
                        break;
                    case "top":
                        tbl.CellDefault.VAlign = ceTe.BelleTor.VAlign.Top;
                        break;
                    case "center":
                        tbl.CellDefault.VAlign = ceTe.BelleTor.VAlign.Center;
                        break;
                }
            }

            if (node.Attributes["align"] != null)
            {
                switch (node.Attributes["align"].Value.ToLower())
                {
                    case "right":
                        tbl.CellDefault.Align = ceTe.BelleTor.TextAlign.Right;
                        break;
                    case "center":
                        tbl.CellDefault.Align = ceTe.BelleTor.TextAlign.Center;
                        break;
                    case "left":
                        tbl.CellDefault.Align = ceTe.BelleTor.TextAlign.Left;
                        break;
                }
            }
        }

        /// <summary>
        /// Fills the static FontStore fields lazily, so fonts are loaded once and then shared by
        /// every generator. It runs on every GetFont call and only loads fields that are still
        /// null.
        /// </summary>
        private void LoadFonts()
        {
            var _fontDir = Environment.GetFolderPath(System.Environment.SpecialFolder.Windows) + @"\Fonts\";
            if (bUseUnicode)
            {
                // bNoUnicodeFont records a failed load, so later calls do not retry reading the
                // Windows Unicode font file.
                if (FontStore._ftUnicode == null && !FontStore.bNoUnicodeFont)
                {
                    try
                    {
                        FontStore._ftUnicode = new OpenTypeFont(_fontDir + "arialuni.ttf", LineBreaker.Default);
                    }
                    catch
                    {
                        FontStore.bNoUnicodeFont = true;
                        FontStore._ftUnicode = null;
                    }
                }
            }
            if (FontStore._ftNormal == null)
            {
                // Non-Unicode fonts are read from embedded byte resources, so they do not depend
                // on the Windows Fonts folder.
                FontStore._ftNormal = new OpenTypeFont(new MemoryStream(XmlTemplates.arial), LineBreaker.Default);
            }
            if (FontStore._ftBold == null)
            {
                FontStore._ftBold = new OpenTypeFont(new MemoryStream(XmlTemplates.arialbd), LineBreaker.Default);
            }
            if (FontStore._ftItalic == null)
            {
                FontStore._ftItalic = new OpenTypeFont(new MemoryStream(XmlTemplates.ariali), LineBreaker.Default);
            }
            if (FontStore._ftBoIt == null)
            {
                FontStore._ftBoIt = new OpenTypeFont(new MemoryStream(XmlTemplates.arialbi), LineBreaker.Default);
            }
        }

        /// <summary>
        /// Returns a shared FontStore font chosen by the node's bold and italic attributes, which
        /// count only when their value is "true" in any letter case. Fonts are loaded first.
        /// </summary>
        private ceTe.BelleTor.Font GetFont(XmlNode node)
        {
            LoadFonts();
            ceTe.BelleTor.Font _retval;
            bool IsBold = node.Attributes["bold"] != null && node.Attributes["bold"].Value.ToLower().Equals("true");
            bool IsItalic = node.Attributes["italic"] != null && node.Attributes["italic"].Value.ToLower().Equals("true");
            if (bUseUnicode)
            {
                // Both flags together select the bold-italic variant; otherwise italic is checked
                // before bold, and with neither flag the normal variant is kept.
                _retval = FontStore._ftUnicodeNormal;
                if (IsBold && IsItalic)
                {
                    _retval = FontStore._ftUnicodeBoIt;
                }
                else if (IsItalic)
                {
                    _retval = FontStore._ftUnicodeItalic;
                }
                else if (IsBold)
                {
                    _retval = FontStore._ftUnicodeBold;
                }
            }
            else
            {
                _retval = FontStore._ftNormal;
                if (IsBold && IsItalic)
                {
                    _retval = FontStore._ftBoIt;
                }
                else if (IsItalic)
                {
                    _retval = FontStore._ftItalic;
                }
                else if (IsBold)
                {
                    _retval = FontStore._ftBold;
                }
            }
            return _retval;
        }

        /// <summary>
        /// Builds bounds from the node's x, y, width and height in millimetres. The pX shift is
        /// added to x and pY plus pEltolas to y, while width and height stay unshifted; all four
        /// are then converted to points.
        /// </summary>
        private ceTe.BelleTor.PageElements.Rectangle GetRectangle(XmlNode node, int pX, int pY, int pEltolas)
        {
            return new ceTe.BelleTor.PageElements.Rectangle(mmToPoint(Convert.ToSingle(node.Attributes["x"].Value, CultureInfo.InvariantCulture) + pX),
            mmToPoint(Convert.ToSingle(node.Attributes["y"].Value, CultureInfo.InvariantCulture) + pY + pEltolas),
            mmToPoint(Convert.ToSingle(node.Attributes["width"].Value, CultureInfo.InvariantCulture)),
            mmToPoint(Convert.ToSingle(node.Attributes["height"].Value, CultureInfo.InvariantCulture)));
        }

        /// <summary>
        /// mm-ből pontot konvertál
        /// </summary>
        /// <param name="i">mm érték</param>
        /// <returns></returns>
        public static float mmToPoint(float i)
        {
            // Uses 2.835 points per millimetre, so 10 mm gives 28.35 points and 210 mm gives
            // 595.35.
            return Convert.ToSingle((i * 2.835));
        }
    }
}
