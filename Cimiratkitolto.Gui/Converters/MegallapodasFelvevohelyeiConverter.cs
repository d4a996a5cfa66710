using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Data;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui.Converters
{
    /// <summary>
    /// Converter for the Megallapodas felvevohelyei groupbox header 
    /// Converter for CheckBox FelvevoTelephelyei_IsChecked property and SelectedFelvevohelyeiViewModel items in the list box 
    /// </summary>
    public class MegallapodasFelvevohelyeiConverter : IMultiValueConverter
    {

        #region IValueConverter Members

        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Any failure, such as missing values, a wrong type or a null list, gives an empty
            // header instead of a binding error.
            try
            {
                string ret = ""; 

                //Minden felvevőhely bekapcsolva
                if (values[0] != null && (bool)values[0] == true) //minden postahely jelölő ki van választva
                {
                    // The "all pickup points" flag takes priority over whatever the list contains.
                    return "0000-Minden postahely";
                }

                // values[1] must be an ICollection<FelvevohelyEntity>. A null or different object
                // throws here and ends in the catch.
                foreach (FelvevohelyEntity felvevohely in (System.Collections.Generic.ICollection<FelvevohelyEntity>)values[1]) //Azon felvevőhelyek IRSZ és Nev propertyje, amelyek ki vannak választva
                {
                    ret += string.Format("{0}-{1}, ",felvevohely.Irsz,felvevohely.Nev); //stringbe "belepakoljuk"
                }

                // Example: entries 1111/A and 2222/B build "1111-A, 2222-B, ", which is trimmed to
                // "1111-A, 2222-B". An empty list stays "".
                if (ret.Length > 2) //van benne valami
                    ret = ret.Substring(0, ret.Length - 2); //utolsó vessző és szóköz nem kell

                return ret;
            }
            catch
            {
                return "";
            }
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }

        #endregion
    }
}
