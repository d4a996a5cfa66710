using Cimiratkitolto.Gui.ViewModel;
using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Markup;

namespace Cimiratkitolto.Gui.Converters
{
    /// <summary>
    ///  Converter from ucPartnerAdatokViewModel SzallitasiMod to visibility
    /// ezzel állítja be az elhelyezkedéshez tartozó textboxot és comboboxot, amely postahely és telvotiaok beállításához kell
    /// The TelvotiaVisibilityConverter basically collapses the FrameWork elements
    /// for ElhelyezkedesHint and ElhelyezkedesTextBox elements
    /// </summary>
    [ValueConversion(typeof(ucPartnerAdatokViewModel.SzallitasiMod), typeof(Visibility))]
    public class KivalasztottSzallitasiModToTelvoTiaVisibilityConverter : MarkupExtension, IValueConverter
    {

        /// <summary>
        /// ProvideValue always returns this one shared instance, so all XAML uses share a single
        /// stateless converter.
        /// </summary>
        static readonly KivalasztottSzallitasiModToTelvoTiaVisibilityConverter instance = new KivalasztottSzallitasiModToTelvoTiaVisibilityConverter();
        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A null value or one that is not a SzallitasiMod gives Collapsed.
            if (value is ucPartnerAdatokViewModel.SzallitasiMod) 
                switch ((value as ucPartnerAdatokViewModel.SzallitasiMod).SzallitasiModKod())
                {
                    // This is the reverse of the street-field converter. HA and RA hide the post
                    // office and post point selector, while PM, PP and CS show it.
                    case "HA":  //Hazhoz kézbesítés, itt ÖSSZESEN TILOS
                        return Visibility.Collapsed;
                    case "RA": //Részkézbesítés, itt ÖSSZESEN TILOS
                        return Visibility.Collapsed;
                    case "PM": //Postahely, ide kell megadni postahelyet
                        return Visibility.Visible;

                    case "PP": //Telvotia, ide kell megadni telvotiaot
                        return Visibility.Visible;
                    case "CS": //Csomagautó, ide kell megadni telvotiaot
                        return Visibility.Visible;
                    // Any code not listed here hides the selector.
                    default:
                        return Visibility.Collapsed;
                }

            return Visibility.Collapsed;
        }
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
