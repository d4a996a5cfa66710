/*
 * WPF validation rule that accepts input only when its trimmed text parses as a double and
 * otherwise fails with a localized message.
 */
using System;
using System.Windows.Controls;
using System.Globalization;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Gui.ValidationRules
{
    public class NumericInputTextValidationRule : ValidationRule
    {
        public override ValidationResult Validate(object value, System.Globalization.CultureInfo cultureInfo)
        {
            double szam;
            // Null becomes an empty string, which fails to parse; this TryParse overload uses the
            // current thread culture, not the cultureInfo argument.
            if (!double.TryParse((value ?? "").ToString().Trim(), out szam))
                return new ValidationResult(false, Lokalizacio.Instance.GetUIString("A_MEGADOTT_ERTEK_NEM_MEGFELELO"));

            return new ValidationResult(true, "");
        }
    }
}
