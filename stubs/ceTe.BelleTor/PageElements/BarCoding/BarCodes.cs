// Stand-in for the ceTe.BelleTor bar codes (not the maker's code): ZXing.Net encodes the symbols, drawn module by module with PDFsharp.
using System.Collections.Generic;
using PdfSharp.Drawing;
using ZXing;
using ZXing.OneD;
using ZXing.QrCode.Internal;

namespace ceTe.BelleTor.PageElements.BarCoding
{
    public class Code128 : PageElement
    {
        private readonly string value;
        private readonly float y, height;

        /// <summary>A Code 128 symbol whose bars start at (x, y) and are height tall.</summary>
        public Code128(string value, float x, float y, float height)
        {
            this.value = value; X = x; this.y = y; this.height = height;
            XDimension = 1;
            FontSize = 8;
        }

        public float X { get; set; }
        /// <summary>Width of the narrowest bar in points.</summary>
        public float XDimension { get; set; }
        /// <summary>Width of the narrowest bar in thousandths of an inch.</summary>
        public float XDimensionMils { get { return XDimension * 1000f / 72f; } set { XDimension = value * 72f / 1000f; } }
        public float FontSize { get; set; }
        public int LookAhead { get; set; }
        public bool ShowText { get; set; }
        /// <summary>Starts the symbol with FNC1 (GS1-128); parentheses around the application identifiers are not encoded.</summary>
        public bool IsUCCEAN128 { get; set; }
        public float Angle { get; set; }

        private bool[] Encode()
        {
            var hints = new Dictionary<EncodeHintType, object>();
            string data = value;
            if (IsUCCEAN128)
            {
                hints[EncodeHintType.GS1_FORMAT] = true;
                data = data.Replace("(", string.Empty).Replace(")", string.Empty);
            }
            return new Code128Writer().encode(data, hints);
        }

        internal override XPoint Position { get { return new XPoint(X, y); } }

        public float GetSymbolWidth()
        {
            return Encode().Length * XDimension;
        }

        internal override void Draw(XGraphics gfx)
        {
            bool[] modules = Encode();
            Rotated(gfx, Angle, X, y, () =>
            {
                for (int i = 0; i < modules.Length; i++)
                {
                    int start = i;
                    while (i < modules.Length && modules[i]) i++;
                    if (i > start) gfx.DrawRectangle(XBrushes.Black, X + start * XDimension, y, (i - start) * XDimension, height);
                }
                Font font = Font.TextFont;
                if (ShowText && font != null)
                {
                    Label.DrawLines(gfx, value, font, FontSize, X, y + height, modules.Length * XDimension, FontSize * 1.2f,
                        TextAlign.Center, VAlign.Top, RgbColor.Black, false);
                }
            });
        }
    }

    public enum QrCodeEncoding { Byte }

    public enum QrCodeErrorCorrectionLevel { Medium }

    public enum QrCodeVersion { Version05 = 5 }

    public class QrCode : PageElement
    {
        private readonly ByteMatrix matrix;
        private readonly float x, y;

        /// <summary>A QR symbol of the given version with its top-left module at (x, y).</summary>
        public QrCode(string value, float x, float y, QrCodeEncoding encoding, QrCodeErrorCorrectionLevel errorCorrection, QrCodeVersion version)
        {
            this.x = x; this.y = y;
            var hints = new Dictionary<EncodeHintType, object>
            {
                { EncodeHintType.QR_VERSION, (int)version },
                { EncodeHintType.CHARACTER_SET, "UTF-8" }
            };
            matrix = Encoder.encode(value, ErrorCorrectionLevel.M, hints).Matrix;
            XDimension = 1;
        }

        internal float XDimension { get; set; }
        public float XDimensionMils { get { return XDimension * 1000f / 72f; } set { XDimension = value * 72f / 1000f; } }
        public float Angle { get; set; }

        internal override void Draw(XGraphics gfx)
        {
            Rotated(gfx, Angle, x, y, () =>
            {
                for (int row = 0; row < matrix.Height; row++)
                    for (int col = 0; col < matrix.Width; col++)
                        if (matrix[col, row] == 1)
                            gfx.DrawRectangle(XBrushes.Black, x + col * XDimension, y + row * XDimension, XDimension, XDimension);
            });
        }
    }
}
