/*
 * Backs the password-change page. The constructor registers MvvmValidation rules. The old password
 * is required and must equal the stored one, the two new entries must match, and the first must be
 * at least three characters. SaveExecute runs all rules and refreshes the three bound fields. Only
 * when every rule passes does it load the user entity, replace its password with Pw1 and save
 * through FelhasznalokManager. Success shows an information dialog and then raises BackSelected; a
 * missing user or any exception shows an alert and keeps the page open.
 */
using System;
using System.Linq.Expressions;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Gui.View;
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using Telerik.Windows.Controls;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui.ViewModel.Beallitasok
{
    class ucJelszoViewModel : ViewModelBase
    {
        public ucJelszoViewModel()
            : base(false)
        {
            // In this class the rules are evaluated only through Validate, which SaveExecute
            // calls.
            Validator.AddRequiredRule(() => PwOriginal, Lokalizacio.Instance.GetUIString("FIELDREQUIRED"));

            // PWRegiOK reads the user from the database each time this rule is evaluated.
            Validator.AddRule(() => PwOriginal, () => RuleResult.Assert(PWRegiOK(), Lokalizacio.Instance.GetUIString("HIBAS_JELSZO")));
            // The mismatch rule is attached to both fields so each can show an error. Example: Pw1
            // "abc" and Pw2 "abd" fail on both.
            Validator.AddRule(() => Pw1, () => RuleResult.Assert(PWEgyezik(), Lokalizacio.Instance.GetUIString("HIBAS_JELSZO")));
            Validator.AddRule(() => Pw2, () => RuleResult.Assert(PWEgyezik(), Lokalizacio.Instance.GetUIString("HIBAS_UJ_JELSZO")));
            // Both length rules test Pw1, so Pw2 shows the same error when Pw1 is too short. "ab"
            // fails and "abc" passes.
            Validator.AddRule(() => Pw1, () => RuleResult.Assert(Pw1.Length >= 3, Lokalizacio.Instance.GetUIString("JELSZO_HOSSZ")));
            Validator.AddRule(() => Pw2, () => RuleResult.Assert(Pw1.Length >= 3, Lokalizacio.Instance.GetUIString("JELSZO_HOSSZ")));
            // Reloads the current user before any rule or save reads its Id.
            App.Current.ReloadAktualisFelhasznalo();
        }


        #region Property
        #region Field

        /// <summary>
        /// A Parancs esemény tulajdonságai.
        /// </summary>
        #region Command properties

        #region NoCommand

        private RelayCommand _backCommand;
        private RelayCommand _saveCommand;

        #endregion // NoCommand

        #region YesCommand

        #endregion // YesCommand

        #endregion //Command properties


        #region Event properties

        #region DeleteConfirmSelected

        public event EventHandler BackSelected;

        protected void OnBackSelected()
        {
            if (BackSelected != null)
            {
                BackSelected(this, EventArgs.Empty);
            }
        }

        #endregion // BackSelected

        #endregion //Event properties

        #endregion // Field

        #region PwOriginal

        string pwOriginal = "";
        public string PwOriginal
        {
            get { return pwOriginal; }
            set 
            { 
                pwOriginal = value;
                OnPropertyChanged("PwOriginal");
            }
        }

        #endregion
        #region IsValid

        /// <summary>
        /// Set only by Validate. The setter raises PropertyChanged only when the value actually
        /// changes.
        /// </summary>
        private bool _isValid;

        public bool IsValid
        {
            get { return _isValid; }
            set
            {
                if (_isValid == value) return;

                _isValid = value;
                OnPropertyChanged("IsValid");
            }
        }

        #endregion // IsValid

        #region Pw1

        /// <summary>
        /// Starts empty so the length rule can read Pw1.Length before the user types anything.
        /// </summary>
        string pw1 = "";
        public string Pw1
        {
            get { return pw1; }
            set
            {
                pw1 = value;
                OnPropertyChanged("Pw1");
            }
        }
        #endregion

        #region Pw2

        string pw2 = "";
        public string Pw2
        {
            get { return pw2; }
            set
            {
                pw2 = value;
                OnPropertyChanged("Pw2");
            }
        }
        #endregion

        #endregion // Property

        #region Methode
        #region Validate

        private void Validate()
        {
            // ValidateAll evaluates every registered rule, not only those for the last changed
            // field.
            IsValid = Validator.ValidateAll().IsValid;
        }

        #endregion // Validate

        #region ProcessTheAnswer

        /// <summary>
        /// Processes the answer.
        /// </summary>
        /// <param name="result">The result.</param>
        public void ProcessTheAnswer(WindowClosedEventArgs result)
        {
            // DialogResult is nullable, so only an explicit Yes goes back.
            if (result.DialogResult == true)
            {
                OnBackSelected();
            }
        }
        #endregion // ProcessTheAnswer
        #region ProcessTheAnswerSaved

        /// <summary>
        /// Processes the answer.
        /// </summary>
        /// <param name="result">The result.</param>
        public void ProcessTheAnswerSaved(WindowClosedEventArgs result)
        {
            OnBackSelected();
        }
        #endregion // ProcessTheAnswer

        #region PWRegiOK

        /// <summary>
        /// Also returns false when the user record is not found, so the old-password rule fails in
        /// that case.
        /// </summary>
        private bool PWRegiOK()
        {
            FelhasznalokManager felhasznaloManager = new FelhasznalokManager();
            FelhasznaloEntity fel = felhasznaloManager.GetFelhasznalo(App.Current.AktualisFelhasznalo.Id);
            
            if (fel != null && fel.Jelszo == PwOriginal)
                return true;

            return false;
        }

        private bool PWEgyezik()
        {
            return Pw1 == Pw2;
        }
        #endregion // PWsOK

        #endregion // Methode

        #region Command
        #region BackCommand
        public RelayCommand BackCommand
        {
            get
            {
                if (_backCommand == null)
                    _backCommand = new RelayCommand(BackExecute);

                return _backCommand;
            }
        }
        #endregion // BackCommand

        #region SaveCommand
        public RelayCommand SaveCommand
        {
            get
            {
                if (_saveCommand == null)
                    _saveCommand = new RelayCommand(SaveExecute);

                return _saveCommand;
            }
        }
        #endregion // SaveCommand

        #endregion // Command

        #region CommandExecute
        #region BackExecute
        private void BackExecute()
        {

            OnBackSelected();

        }
        #endregion // BackExecute

        #region SaveExecute
        private void SaveExecute()
        {

            Validate();

            // Raised after validation so bindings on these fields refresh.
            OnPropertyChanged("PwOriginal");
            OnPropertyChanged("Pw1");
            OnPropertyChanged("Pw2");

            // When any rule fails, nothing is saved and no dialog is shown.
            if (IsValid)
            {
                try
                {
                    FelhasznalokManager felhasznalokManager = new FelhasznalokManager();
                    FelhasznaloEntity fe = felhasznalokManager.GetFelhasznalo(App.Current.AktualisFelhasznalo.Id);
                    if (fe != null)
                    {
                        // Pw1 is stored as typed; Pw2 served only the equality check.
                        fe.Jelszo = Pw1;
                        // Persists the change made to the entity loaded through this same manager
                        // instance.
                        felhasznalokManager.Save();

                        DialogParameters parameters = new DialogParameters();
                        parameters.Content = Lokalizacio.Instance.GetUIString("JELSZO_CHANGED");
                        // After the user closes this dialog, ProcessTheAnswerSaved raises
                        // BackSelected.
                        App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Information, ProcessTheAnswerSaved);
                    }
                    else
                    {
                        // Reached when the user record is not found. The page stays open.
                        DialogParameters parameters = new DialogParameters();
                        parameters.Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_NEM_MENTVE");
                        App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Alert, null);
                    }
                }
                catch
                {
                    DialogParameters parameters = new DialogParameters();
                    parameters.Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_NEM_MENTVE");
                    App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Alert, null);
                }
            }
        }
        #endregion // SaveExecute

        #endregion // CommandExecute
    }
}
