/*
 * Turns a Color into a display name by matching its #AARRGGBB text from Color.ToString against a
 * fixed set of twelve opaque colors. Any other color gets an empty string.
 */
using System;
using System.Windows.Data;
using System.Windows.Media;

namespace Cimiratkitolto.Gui.Converters
{
    public class ColorToStringConverter : IValueConverter
    {
        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The unboxing cast throws for null or for any value that is not a boxed Color.
            var color = (Color)value;
            switch (color.ToString())
            {
                case "#FF000000": return "Black";
                case "#FF9ACD32": return "Green Yellow";
                case "#FFFF00FF": return "Fuchsia";
                case "#FF1E90FF": return "Dodger Blue";
                case "#FFFFD700": return "Gold";
                case "#FFDC143C": return "Crimson";
                case "#FF6495ED": return "Corn Flower Blue";
                case "#FF66CDAA": return "Medium Aquamarine";
                case "#FFEE82EE": return "Violet ";
                case "#FFD8BFD8": return "Thistle";
                case "#FFFA8072": return "Salmon";
                case "#FF3CB371": return "Medium Sea Green";
                // Matching is exact text comparison, so the same hue with a different alpha, for
                // example #809ACD32, gets an empty name.
                default: return "";
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
