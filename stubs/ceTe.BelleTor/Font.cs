// Stand-in for the ceTe.BelleTor fonts (not the maker's code): each font's bytes are handed to PDFsharp through an IFontResolver.
using System;
using System.Collections.Generic;
using System.IO;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

namespace ceTe.BelleTor
{
    public abstract class Font
    {
        private static readonly FontBytesResolver resolver = new FontBytesResolver();
        private static readonly XGraphics measure = XGraphics.CreateMeasureContext(new XSize(1000, 1000), XGraphicsUnit.Point, XPageDirection.Downwards);
        private readonly Dictionary<float, XFont> sizes = new Dictionary<float, XFont>();
        private readonly string familyName;
        private static Font textFont;

        internal Font(byte[] fontData)
        {
            EnsureResolver();
            familyName = resolver.Register(fontData);
            if (textFont == null) textFont = this;
        }

        /// <summary>
        /// Font for texts that name none (the text under a bar code): the first font the program
        /// loaded, else Arial or Liberation Sans from the system's font folder, else none.
        /// </summary>
        internal static Font TextFont
        {
            get
            {
                if (textFont == null)
                {
                    foreach (string path in new[] { Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "arial.ttf"),
                        "/usr/share/fonts/truetype/liberation/LiberationSans-Regular.ttf" })
                    {
                        if (File.Exists(path)) return new OpenTypeFont(path, Text.LineBreaker.Default);
                    }
                }
                return textFont;
            }
        }

        internal static void EnsureResolver()
        {
            if (GlobalFontSettings.FontResolver != resolver)
            {
                GlobalFontSettings.FontResolver = resolver;
            }
        }

        /// <summary>Width of the text in points at the given size.</summary>
        public float GetTextWidth(string text, float size)
        {
            XFont font = GetXFont(size);
            lock (measure)
            {
                return (float)measure.MeasureString(text ?? string.Empty, font).Width;
            }
        }

        /// <summary>Distance from one line's top to the next's, in points.</summary>
        internal float GetLineHeight(float size)
        {
            return (float)GetXFont(size).GetHeight();
        }

        internal XFont GetXFont(float size)
        {
            lock (sizes)
            {
                XFont font;
                if (!sizes.TryGetValue(size, out font))
                {
                    font = new XFont(familyName, size, XFontStyleEx.Regular, new XPdfFontOptions(PdfFontEncoding.Unicode));
                    sizes.Add(size, font);
                }
                return font;
            }
        }

        private class FontBytesResolver : IFontResolver
        {
            private readonly Dictionary<string, byte[]> fonts = new Dictionary<string, byte[]>();

            internal string Register(byte[] data)
            {
                lock (fonts)
                {
                    string name = "BelleTorFont" + (fonts.Count + 1);
                    fonts.Add(name, data);
                    return name;
                }
            }

            public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
            {
                lock (fonts)
                {
                    return fonts.ContainsKey(familyName) ? new FontResolverInfo(familyName) : null;
                }
            }

            public byte[] GetFont(string faceName)
            {
                lock (fonts)
                {
                    byte[] data;
                    return fonts.TryGetValue(faceName, out data) ? data : null;
                }
            }
        }
    }

    /// <summary>A TrueType/OpenType font read from a stream or a file.</summary>
    public class OpenTypeFont : Font
    {
        public OpenTypeFont(Stream stream, Text.LineBreaker lineBreaker) : base(ReadAll(stream))
        {
        }

        public OpenTypeFont(string filePath, Text.LineBreaker lineBreaker) : base(File.ReadAllBytes(filePath))
        {
        }

        private static byte[] ReadAll(Stream stream)
        {
            using (var ms = new MemoryStream())
            {
                stream.CopyTo(ms);
                return ms.ToArray();
            }
        }
    }
}
