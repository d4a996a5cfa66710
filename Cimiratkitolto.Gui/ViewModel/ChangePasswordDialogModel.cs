/*
 * Backs the change-password dialog: localized captions, the two password fields and commands to
 * save or cancel. Three MvvmValidation rules require the password to have at least 3 characters
 * (registered under both fields) and to match the confirmation, and each setter revalidates only
 * its own property. ModifyCommand runs all rules; on success it writes the password to the user
 * loaded by FelhasznalokManager and to the bound Felhasznalo, saves, then calls CloseSignal, and
 * on failure it shows the first error in a Telerik alert. The host must set Felhasznalo and
 * CloseSignal before either command runs.
 */
using System;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using MvvmValidation;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
    class ChangePasswordDialogModel : ViewModelBase
    {
        #region Public Fields

        public string PasswordTitle { get { return Lokalizacio.Instance.GetUIString("UJ_JELSZO"); } }
        public string PasswordConfirmTitle { get { return Lokalizacio.Instance.GetUIString("UJ_JELSZO_MEGEROSITES"); } }
        public string SaveButtonTitle { get { return Lokalizacio.Instance.GetUIString("MODOSITAS"); } }
        public string CancelButtonTitle { get { return Lokalizacio.Instance.GetUIString("MEGSEM"); } }
        public string WindowTitle { get { return Lokalizacio.Instance.GetUIString("JELSZO_MODOSITAS"); } }

        private string password = string.Empty;
        private string passwordConfirm = string.Empty;

        private FelhasznaloEntity _felhasznalo;

        #endregion //Public Fields

        #region Public Methods

        public ChangePasswordDialogModel()
            : base(false)
        {
            // Rules read the backing fields, so they see the value the setter has just assigned
            // before it calls Validate.
            Validator.AddRule(() => Password, () =>
            {
                return RuleResult.Assert(password.Length >= 3, string.Format(Lokalizacio.Instance.GetUIString("JELSZONAK_MINIMUM_KARAKTER"), "3"));
            });

            Validator.AddRule(() => PasswordConfirm, () =>
            {
                return RuleResult.Assert(password.Length >= 3, string.Format(Lokalizacio.Instance.GetUIString("JELSZONAK_MINIMUM_KARAKTER"), "3"));
            });

            // The match rule is registered under Password only, so editing PasswordConfirm does
            // not rerun it; ValidateAll in ModifyCommandExecute still checks it.
            Validator.AddRule(() => Password, () =>
            {
                return RuleResult.Assert(password.Equals(passwordConfirm), Lokalizacio.Instance.GetUIString("JELSZO_NEM_EGYEZIK_MEGEROSITESSEL"));
            });
        }

        public FelhasznaloEntity Felhasznalo
        {
            get { return _felhasznalo; }
            set { _felhasznalo = value; }
        }

        public string Password
        {
            get { return password; }
            set
            {
                // string.Equals is ordinal and case-sensitive, so only a real change of text
                // triggers validation and notification.
                if (!password.Equals(value))
                {
                    password = value;
                    Validator.Validate("Password");
                    OnPropertyChanged("Password");
                }
            }
        }

        public string PasswordConfirm
        {
            get { return passwordConfirm; }
            set
            {
                if (!passwordConfirm.Equals(value))
                {
                    passwordConfirm = value;
                    Validator.Validate("PasswordConfirm");
                    OnPropertyChanged("PasswordConfirm");
                }
            }
        }

        #endregion //Public Methods

        #region Commands

        private RelayCommand cancelCommand;
        public RelayCommand ModifyCommand
        {
            get
            {
                return modifyCommand ?? (modifyCommand = new RelayCommand(
                  ModifyCommandExecute,
                  () =>
                  {
                      // CanExecute is always true, so the button stays enabled and validation
                      // happens only when it is clicked.
                      return true;
                  }));
            }
        }

        public RelayCommand CancelCommand
        {
            get
            {
                return cancelCommand ?? (cancelCommand = new RelayCommand(
                    CancelExecute,
                    () =>
                    {
                        return true;
                    }));
            }
        }

        #endregion //Commands

        /// <summary>
        /// Invoked by both commands without a null check, so it must be assigned before either
        /// runs.
        /// </summary>
        public Action CloseSignal;
        private RelayCommand modifyCommand;

        private void ModifyCommandExecute()
        {
            var validationEredmeny = Validator.ValidateAll();

            if (validationEredmeny.IsValid)
            {
                var felhasznalokManager = new FelhasznalokManager();
                // The manager's copy is the one Save persists; the bound entity is updated as well
                // so it matches the saved value.
                felhasznalokManager.GetFelhasznalo(Felhasznalo.Id).Jelszo = password;
                _felhasznalo.Jelszo = password;

                felhasznalokManager.Save();

                // CloseSignal is reached only after Save returns; an exception from Save
                // propagates and leaves the dialog open.
                CloseSignal();
            }
            else
            {
                // Only the first error is shown; for example the password "ab" with confirmation
                // "abc" fails all three rules, yet the alert shows a single message.
                RadWindow.Alert(new DialogParameters()
                {
                    Content = validationEredmeny.ErrorList[0].ErrorText,
                    Header = "Hiba!"
                });
            }

        }

        private void CancelExecute()
        {
            CloseSignal();
        }
    }
}
