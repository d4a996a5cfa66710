using Cimiratkitolto.Gui.ViewModel.Nemzetkozi;
using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Markup;

namespace Cimiratkitolto.Gui.Converters
{
    /// <summary>
    ///  Converter from ucNemzetkoziPartnerAdatokViewModel SzallitasiMod to visibility
    /// ezzel állítja be az elhelyezkedéshez tartozó textboxot és comboboxot, amely kozterulet, kozteruletjelleg, kozterulettipus, hazszam textboxokat jeleníti meg
    /// The KozteruletVisibilityConverter basically collapses the FrameWork elements
    /// for ElhelyezkedesHint and ElhelyezkedesTextBox elements
    /// </summary>
    [ValueConversion(typeof(ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod), typeof(Visibility))]
    public class KivalasztottNemzetkoziSzallitasiModToKozteruletVisibilityConverter : MarkupExtension, IValueConverter
    {

        /// <summary>
        /// ProvideValue always returns this one shared instance, so every XAML use of the markup
        /// extension gets the same converter. It holds no state.
        /// </summary>
        static readonly KivalasztottNemzetkoziSzallitasiModToKozteruletVisibilityConverter instance = new KivalasztottNemzetkoziSzallitasiModToKozteruletVisibilityConverter();
        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A value that is not a SzallitasiMod, including null, skips the switch and gives
            // Collapsed.
            if (value is ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod)
                switch ((value as ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod).SzallitasiModKod())
                {
                    // Only home delivery (HA) and partial delivery (RA) show the street, street
                    // type and house number fields. PM, PP, CS, EA and any unknown code collapse
                    // them.
                    case "HA":  //Hazhoz kézbesítés, itt mindent meg kell adni
                        return Visibility.Visible;
                    case "RA": //Részkézbesítés, itt is mindent meg kell adni
                        return Visibility.Visible;
                    case "PM": //Postahely, ide pont nem kell megadni
                        return Visibility.Collapsed;

                    case "PP": //Telvotia, ide pont nem kell megadni
                        return Visibility.Collapsed;
                    case "CS": //Csomagautó, ide pont nem kell megadni
                        return Visibility.Collapsed;
                    case "EA": //Elektronikus átvétel, ide nem kell
                        return Visibility.Collapsed;
                    default:
                        return Visibility.Collapsed;
                }

            return Visibility.Collapsed;
        }
        /// <summary>
        /// Nothing is converted back. The result is always null.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return null;
        }


        #endregion

        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            return instance;
        }

    }
}
