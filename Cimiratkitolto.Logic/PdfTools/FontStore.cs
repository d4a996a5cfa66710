/*
 * Static fields hold one set of PDF fonts shared across the whole process: four style fonts plus
 * an optional Unicode font, which the four Unicode properties prefer over the style fonts.
 */
using ceTe.BelleTor;

namespace Cimiratkitolto.Logic.PdfTools
{
    internal static class FontStore
    {
        public static Font _ftBoIt;
        public static Font _ftBold;
        public static Font _ftItalic;
        public static Font _ftNormal;
        public static Font _ftUnicode;
        public static bool bNoUnicodeFont = false;

        /// <summary>
        /// Once _ftUnicode is set, all four properties return that same font, so the bold or italic
        /// style is not kept.
        /// </summary>
        public static Font _ftUnicodeBoIt
        {
            get { return _ftUnicode ?? _ftBoIt; }
        }

        public static Font _ftUnicodeBold
        {
            get { return _ftUnicode ?? _ftBold; }
        }

        public static Font _ftUnicodeItalic
        {
            get { return _ftUnicode ?? _ftItalic; }
        }

        public static Font _ftUnicodeNormal
        {
            get { return _ftUnicode ?? _ftNormal; }
        }
    }
}
