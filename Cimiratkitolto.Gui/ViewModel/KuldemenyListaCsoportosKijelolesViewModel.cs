/*
 * Backs the group-selection dialog for the item list: a mode plus start and end serial numbers
 * entered as text. Both number rules apply only in SorszamTartomany mode and pass in any other
 * mode. Every change of the mode or of either text reruns all rules and stores the result in
 * IsValid, which the dialog can bind to. DialogResult and the localized title are exposed for the
 * dialog window.
 */
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using System;

namespace Cimiratkitolto.Gui.ViewModel
{
    class KuldemenyListaCsoportosKijelolesViewModel : ViewModelBase
    {
        private bool? _dialogResult;
        private string _kezdoSorszamStr;
        private string _zaroSorszamStr;
        private CsoportosKijelolesMode _mode;
        /// <summary>
        /// The title is read from localization once, when the object is created.
        /// </summary>
        private readonly string _title = Lokalizacio.Instance.GetUIString("CSOP_KIJELOLES_TITLE");
        /// <summary>
        /// Starts as true; the Mode assignment in the constructor revalidates only if Osszes
        /// differs from the field's default value.
        /// </summary>
        private bool _isValid = true;

        public KuldemenyListaCsoportosKijelolesViewModel() : base(false)
        {
            Validator.AddRule(() => this.KezdoSorszamStr, () =>
                {
                    // In other modes the fields are ignored, so leaving them empty does not block
                    // the dialog.
                    if (this._mode != CsoportosKijelolesMode.SorszamTartomany) { return RuleResult.Valid(); }
                    RuleResult ruleResult = new RuleResult();
                    int temp = 0;
                    // Checks run in order: empty gives FIELDREQUIRED, non-integer gives a parse
                    // error, and negative gives the non-negative error. Example: "12" passes,
                    // "abc" fails the second check and "-3" fails the third. The start and end are
                    // not compared with each other.
                    if (string.IsNullOrEmpty(KezdoSorszamStr)) { ruleResult.AddError(Lokalizacio.Instance.GetUIString("FIELDREQUIRED")); }
                    else if (!Int32.TryParse(KezdoSorszamStr, out temp)) { ruleResult.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1")); }
                    else if (temp < 0) { ruleResult.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONNONNEGATIVE")); }
                    return ruleResult;
                });
            Validator.AddRule(() => this.ZaroSorszamStr, () =>
            {
                if (this._mode != CsoportosKijelolesMode.SorszamTartomany) { return RuleResult.Valid(); }
                RuleResult ruleResult = new RuleResult();
                int temp = 0;
                if (string.IsNullOrEmpty(ZaroSorszamStr)) { ruleResult.AddError(Lokalizacio.Instance.GetUIString("FIELDREQUIRED")); }
                else if (!Int32.TryParse(ZaroSorszamStr, out temp)) { ruleResult.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1")); }
                else if (temp < 0) { ruleResult.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONNONNEGATIVE")); }
                return ruleResult;
            });
            // The value is set through the property so that a change of mode raises notification
            // and revalidation.
            this.Mode = CsoportosKijelolesMode.Osszes;
        }

        public bool IsValid
        {
            get { return _isValid; }
            set
            {
                if (this._isValid != value)
                {
                    this._isValid = value;
                    OnPropertyChanged("IsValid");
                }
            }
        }

        public bool? DialogResult
        {
            get { return _dialogResult; }
            set
            {
                if (this._dialogResult != value)
                {
                    this._dialogResult = value;
                    OnPropertyChanged("DialogResult");
                }
            }
        }

        public CsoportosKijelolesMode Mode
        {
            get { return _mode; }
            set
            {
                if (this._mode != value)
                {
                    this._mode = value;
                    OnPropertyChanged("Mode");
                    // Switching to range mode while the fields are empty makes IsValid false at
                    // once.
                    var validationResult = Validator.ValidateAll();
                    this.IsValid = validationResult.IsValid;
                }
            }
        }

        public string KezdoSorszamStr {
            get { return _kezdoSorszamStr; }
            set
            {
                if (this._kezdoSorszamStr != value)
                {
                    this._kezdoSorszamStr = value;
                    OnPropertyChanged("KezdoSorszamStr");
                    // All rules are validated, not just this field, so IsValid always covers both
                    // numbers.
                    var validationResult = Validator.ValidateAll();
                    this.IsValid = validationResult.IsValid;
                }
            }
        }

        public string ZaroSorszamStr
        {
            get { return _zaroSorszamStr; }
            set
            {
                if (this._zaroSorszamStr != value)
                {
                    this._zaroSorszamStr = value;
                    OnPropertyChanged("ZaroSorszamStr");
                    var validationResult = Validator.ValidateAll();
                    this.IsValid = validationResult.IsValid;
                }
            }
        }

        public string DialogTitle
        {
            get { return _title; }
        }
    }
}
