/*
 * Two WPF binding validation rules check that entered text parses as an integer or a decimal and
 * lies inside an inclusive Min..Max range. Each rule first parses the value's text and reports a
 * parse failure as FieldName followed by a localized message. Otherwise it compares the number
 * against the bounds and reports a range failure with CustomMessage if one is set, or with a
 * localized range message.
 */
using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Logic.Common;
using Telerik.Windows.Controls;
using Cimiratkitolto.Logic.UgyfelFajl;
using System.Collections.Concurrent;

namespace Cimiratkitolto.Gui
{
    #region ValidationRuliok
    public class IntegerValidationRule : ValidationRule
    {
        /// <summary>
        /// When non-empty, this replaces the localized range message; it is not used for parse
        /// failures.
        /// </summary>
        private string _customMessage = string.Empty;

        private string _fieldName = "Field";

        /// <summary>
        /// With the full int range as default bounds, only text that fails to parse is rejected
        /// until Min or Max is set.
        /// </summary>
        private int _max = int.MaxValue;

        private int _min = int.MinValue;

        public int Min
        {
            get
            {
                return _min;
            }

            set
            {
                _min = value;
            }
        }

        public int Max
        {
            get
            {
                return _max;
            }

            set
            {
                _max = value;
            }
        }

        public string FieldName
        {
            get
            {
                return _fieldName;
            }

            set
            {
                _fieldName = value;
            }
        }

        public string CustomMessage
        {
            get
            {
                return _customMessage;
            }

            set
            {
                _customMessage = value;
            }
        }

        /// <summary>
        /// Bounds are inclusive. With Min=1 and Max=10, "10" passes and "15" fails with
        /// INTVALIDATIONRES2 formatted with FieldName, 1 and 10. "abc" fails with FieldName
        /// followed by INTVALIDATIONRES1, and so does "3000000000", because it overflows int and
        /// fails parsing before the range check.
        /// </summary>
        public override ValidationResult Validate(object value, System.Globalization.CultureInfo cultureInfo)
        {
            int dummy = 0;

            // int.TryParse without a culture argument parses with the current thread culture, not
            // cultureInfo; a null value throws here from ToString.
            if (!int.TryParse(value.ToString(), out dummy))
            {
                return new ValidationResult(false, string.Format("{0} {1}", FieldName, Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1")));
            }
            else if (dummy < Min || dummy > Max)
            {
                if (!string.IsNullOrEmpty(CustomMessage))
                {
                    return new ValidationResult(false, CustomMessage);
                }
                else
                {
                    return new ValidationResult(false, string.Format(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"), FieldName, Min, Max));
                }
            }

            return new ValidationResult(true, null);
        }
    }

    public class DecimalValidationRule : ValidationRule
    {
        private string _customMessage = string.Empty;

        private string _fieldName = "Field";

        /// <summary>
        /// The full decimal range is the default, so only unparseable text fails until Min or Max
        /// is set.
        /// </summary>
        private decimal _max = decimal.MaxValue;

        private decimal _min = decimal.MinValue;

        public decimal Min
        {
            get
            {
                return _min;
            }

            set
            {
                _min = value;
            }
        }

        public decimal Max
        {
            get
            {
                return _max;
            }

            set
            {
                _max = value;
            }
        }

        public string FieldName
        {
            get
            {
                return _fieldName;
            }

            set
            {
                _fieldName = value;
            }
        }
        public string CustomMessage
        {
            get
            {
                return _customMessage;
            }

            set
            {
                _customMessage = value;
            }
        }
        public override ValidationResult Validate(object value, System.Globalization.CultureInfo cultureInfo)
        {
            decimal dummy = default(decimal);

            // Parsing uses the current thread culture, so the accepted decimal separator follows
            // that culture rather than the cultureInfo argument.
            if (!decimal.TryParse(value.ToString(), out dummy))
            {
                return new ValidationResult(false, string.Format("{0} {1}", FieldName, Lokalizacio.Instance.GetUIString("DECVALIDATIONRES1")));
            }
            else if (dummy < Min || dummy > Max)
            {
                if (!string.IsNullOrEmpty(CustomMessage))
                {
                    return new ValidationResult(false, CustomMessage);
                }
                else
                {
                    // The localized format string receives FieldName, Min and Max as arguments 0,
                    // 1 and 2.
                    return new ValidationResult(false, string.Format(Lokalizacio.Instance.GetUIString("DECVALIDATIONRES2"), FieldName, Min, Max));
                }
            }

            return new ValidationResult(true, null);
        }
    }
    #endregion
}
