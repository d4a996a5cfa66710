using System;
using System.Linq;
using System.Resources;
using System.Windows.Data;

namespace Cimiratkitolto.Gui.Converters
{
    /// <summary>
    /// Átalakítja a levél darabszámát, tömegét felkiáltójelhez köthető értékké, illetve visszafelé.
    /// </summary>
    /// <remarks>Egy értéket fogad: a darabszámot, tömeget.
    /// Darabszám és tömeg esetén: "x db" illetve "xy g"
    /// Egyéb esetben "x db felkiáltójel a hozzá kötődő paraméteren.</remarks>
    /// <seealso cref="System.Windows.Data.IMultiValueConverter" />
    public class DarabConverter : IMultiValueConverter
    {
        /// <summary>
        /// Converts the quantity and its unit to a string.
        /// </summary>
        /// <param name="values">The values.</param>
        /// <param name="targetType">The type of the target.</param>
        /// <param name="parameter">The parameter.</param>
        /// <param name="culture">The culture.</param>
        /// <returns>
        /// An object.
        /// </returns>
        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Without a parameter, values[0] is the count and values[1] the unit, e.g. "007" and
            // "db" give "7 db".
            if (parameter == null)
            {
                String sDarab = String.Empty;
                if (values[0] is String)
                {
                    sDarab = (String)values[0];
                    // Leading zeros are stripped only if something remains, so "000" stays "000"
                    // instead of becoming empty.
                    if (!String.IsNullOrEmpty(sDarab) && !String.IsNullOrEmpty(sDarab.TrimStart('0')))
                    {
                        sDarab = sDarab.TrimStart('0');
                    }
                }
                return String.Format("{0} {1}", sDarab, values[1]);
            }
            else
            {
                if (values[0] is String)
                {
                    // With a format parameter the first value is reduced to its digits before
                    // formatting, e.g. "12 db" becomes "12" for a format like "{0} {1}".
                    values[0] = makeNumber((String)values[0]);
                }
                return String.Format(parameter.ToString(), values);
            }
        }

        /// <summary>
        /// Converts a string back to the quantity and its unit.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="targetTypes">The target types.</param>
        /// <param name="parameter">The parameter.</param>
        /// <param name="culture">The culture.</param>
        /// <returns>
        /// An object.
        /// </returns>
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            // Converting back always reports the unit "db", whatever unit was displayed.
            object[] param = new String[] {makeNumber((String)value), "db"};
            return param;
        }
        /// <summary>
        /// Darabszám, súly érték konvertálása.
        /// </summary>
        /// <param name="sInput">A levél String formátuma.</param>
        /// <returns>Középső darabszám, súly.</returns>
        private String makeNumber(String sInput)
        {
            String sDarab = String.Empty;
            if (!String.IsNullOrEmpty(sInput))
            {
                // Only the first space-separated token counts, and only its digits are kept, so "1
                // 200 g" yields "1" and "12a" yields "12".
                sDarab = sInput.Split(new char[] { ' ' })[0];
                sDarab = new String(sDarab.Where(Char.IsDigit).ToArray());
            }
            if (String.IsNullOrEmpty(sDarab))
            {
                // Empty or digitless input becomes "0", so the result is never empty.
                sDarab = "0";
            }

            return sDarab;
        }
    }
}
