/*
 * Turns an EFJ state, bound as an int, into localized display text, and turns state keys back into
 * that int. Convert maps the number to a localization key through a switch and then looks the key
 * up with Lokalizacio. ConvertBack matches key strings directly to the EfjAllapot values. Neither
 * method lets an exception escape: Convert falls back to a fixed error text, and ConvertBack logs
 * through Logolas and returns 0.
 */
using System;
using System.Windows.Data;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui.Converters
{
    /// <summary>
    /// Az <see cref="Efj.Statusz">EFJ státuszának</see> szöveggyé alakítása és vissza.
    /// </summary>
    /// <seealso cref="System.Windows.Data.IValueConverter" />
    class EfjStatuszToStringConverter : IValueConverter
    {
        /// <summary>
        /// Az <see cref="Efj.Statusz">EFJ státuszának</see> szöveggyé alakítása.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="targetType">The <see cref="Efj.Statusz">EFJ státusza</see>.</param>
        /// <param name="parameter">The parameter.</param>
        /// <param name="culture">The culture.</param>
        /// <returns>A szöveggé alakított <see cref="Efj.Statusz">EFJ státusz</see>.</returns>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Every exception inside this block ends in the catch that returns the fixed error
            // text, so the binding never receives an exception. That covers a failed cast on a
            // null or non-numeric value as well as the out-of-range throw below.
            try
            {
                string status;

                // The value is unboxed to int and compared with each EfjAllapot member cast to
                // int, so the source must supply something that unboxes to int.
                switch ((int) value)
                {
                    case ((int) EfjAllapot.Nincs):
                        status = "EFJ_STATUSZ_NEM_KESZULT";
                        break;
                    case ((int) EfjAllapot.Adathordozo):
                        status = "EFJ_STATUSZ_ADATHORDOZORA_MENTVE";
                        break;
                    case ((int) EfjAllapot.EmailSikeres):
                        status = "EFJ_STATUSZ_EMAIL_ELKULDVE";
                        break;
                    case ((int)EfjAllapot.EmailSikertelen):
                        status = "EFJ_STATUSZ_EMAIL_SIKERTELEN";
                        break;
                    case ((int)EfjAllapot.KozvetlenSikeres):
                        status = "EFJ_STATUSZ_KOZVETLEN_ELKULDVE";
                        break;
                    case ((int)EfjAllapot.KozvetlenSikertelen):
                        status = "EFJ_STATUSZ_KOZVETLEN_SIKERTELEN";
                        break;
                    // Any number outside the six listed states reaches this throw, and the catch
                    // below turns it into the error text.
                    default:
                        throw new ArgumentOutOfRangeException("Ismeretlen EFJ státusz!");
                }
                // The key chosen above becomes display text only here, after the switch, so one
                // lookup covers all cases.
                return Lokalizacio.Instance.GetUIString(status);
            }
            catch
            {
                return "Hiba! Ismeretlen EFJ státusz!";
            }
        }
        /// <summary>
        ///  A szöveggé alakított <see cref="Efj.Statusz">EFJ státusz</see>a alakítása vissza <see cref="Efj.Statusz">EFJ státusszá</see>.
        /// </summary>
        /// <param name="value">A szöveggé alakított <see cref="Efj.Statusz">EFJ státusz</see>.</param>
        /// <param name="targetType">A célként beállított <see cref="Efj.Statusz">EFJ státusz</see> típus.</param>
        /// <param name="parameter">The parameter.</param>
        /// <param name="culture">The culture.</param>
        /// <returns>Visszaadja a megtalált <see cref="Efj.Statusz">EFJ státusz</see>t.</returns>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            try
            {
                // ConvertBack matches raw key strings, not the translated text that Convert
                // returns. A null value passes the cast and matches no case, so it hits the
                // default throw. A non-string value fails the cast and goes to the general catch.
                switch ((string)value)
                {
                    case ("EFJ_STATUSZ_NEM_KESZULT"):
                        return (int)EfjAllapot.Nincs;
                    case ("EFJ_STATUSZ_ADATHORDOZORA_MENTVE"):
                        return (int)EfjAllapot.Adathordozo;
                    case ("EFJ_STATUSZ_EMAIL_ELKULDVE"):
                        return (int)EfjAllapot.EmailSikeres;
                    case ("EFJ_STATUSZ_EMAIL_FOLYAMATBAN"):
                        return (int)EfjAllapot.EmailSikertelen;
                    case ("EFJ_STATUSZ_KOZVETLEN_ELKULDVE"):
                        return (int)EfjAllapot.KozvetlenSikeres;
                    case ("EFJ_STATUSZ_KOZVETLEN_SIKERTELEN"):
                        return (int)EfjAllapot.KozvetlenSikertelen;
                    default:
                        throw new ArgumentOutOfRangeException("Ismeretlen EFJ státusz!");
                }
            }
            catch (ArgumentOutOfRangeException argex)
            {
                // Both failure paths log and return 0 instead of rethrowing, so a failed
                // conversion writes 0 back to the source.
                Logolas.Instance.Error("Nem várt érték az EFJ státusz konvertálása során!", argex);
                return 0;
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Váratlan hiba történt az EFJ státusz konvertálása során!", ex);
                return 0;
            }
        }
    }

}
