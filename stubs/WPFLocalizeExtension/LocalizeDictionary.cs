// Stand-in for WPFLocalizeExtension.Engine.LocalizeDictionary: holds the culture the program's texts are shown in.
using System.Globalization;

namespace WPFLocalizeExtension.Engine
{
    public class LocalizeDictionary
    {
        private static readonly LocalizeDictionary _instance = new LocalizeDictionary();

        private LocalizeDictionary()
        {
            Culture = CultureInfo.CurrentUICulture;
        }

        public static LocalizeDictionary Instance
        {
            get { return _instance; }
        }

        public CultureInfo Culture { get; set; }
    }
}
