/*
 * Drives the page for deleting the current user's database. The typed password arrives through
 * SetPassword and enables the delete command, which first asks for confirmation. On Yes,
 * DeleteExecute refuses while other users are logged in. Otherwise it stages removal of the user
 * record, starts an external helper with two database file paths, then commits and exits the
 * process. If the helper cannot be started or anything throws, an alert is shown and nothing is
 * committed.
 */
using Cimiratkitolto.Logic;
using System;
using System.Diagnostics;
using System.IO;
using Telerik.Windows.Controls;
using Cimiratkitolto.Model;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.DataRepository;

namespace Cimiratkitolto.Gui.ViewModel.Beallitasok
{
    /// <summary>
    /// A Confirm viewModel-je.
    /// </summary>
    class ucAdatbazisTorlesViewModel : ViewModelBase
    {
        #region Property

        #region Field
        /// <summary>
        /// Holds the password as typed, and is null until SetPassword is first called.
        /// </summary>
        private string _password;
       
        #region Command properties
        #region NoCommand
        private RelayCommand _backCommand;
        private RelayCommand _deleteCommand;

        public RelayCommand BackCommand
        {
            get
            {
                if (_backCommand == null)
                    _backCommand = new RelayCommand(BackExecute);

                return _backCommand;
            }
        }

        #endregion // NoCommand

        #region YesCommand
        public RelayCommand DeleteCommand
        {
            get
            {
                // CanExecute compares the current user's stored password with the typed one, so
                // its result can change after each SetPassword call.
                if (_deleteCommand == null)
                    _deleteCommand = new RelayCommand(ShowConfirmMsg, () => App.Current.AktualisFelhasznalo.Jelszo == _password);

                return _deleteCommand;
            }
        }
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

        #region IsJelszoValid
        /// <summary>
        /// Gets a value indicating whether [is jelszo valid].
        /// </summary>
        /// <value><c>true</c> if [is jelszo valid]; otherwise, <c>false</c>.</value>
        public bool IsJelszoValid
        {
            // Same comparison as the DeleteCommand predicate, done with Equals; a null _password
            // gives false.
            get { return App.Current.AktualisFelhasznalo.Jelszo.Equals(_password); }
        }
        #endregion // IsJelszoValid
        #endregion // Property

        #region Constructor
        public ucAdatbazisTorlesViewModel()
            : base(false)
        {
            // Reloads the current user so the password checks compare against freshly loaded user
            // data.
            App.Current.ReloadAktualisFelhasznalo();
        }
        #endregion // Constructor

        #region SetPassword
        /// <summary>
        /// Sets the password.
        /// </summary>
        /// <param name="pPassword">The p password.</param>
        public void SetPassword(string pPassword)
        {
            // Raises a change notification only for IsJelszoValid.
            _password = pPassword;
            OnPropertyChanged("IsJelszoValid");
        }
        #endregion // SetPassword

        #region CommandExecute

        #region ShowConfirmMsg
        /// <summary>
        /// Shows the confirm MSG.
        /// </summary>
        private void ShowConfirmMsg()
        {
            DialogParameters parameters = new DialogParameters();
            parameters.Content = Lokalizacio.Instance.GetUIString("ADATBAZIS_TORLESE_CONFIRM");
            App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Confirm, ProcessTheAnswerConfirm);
        }
        #endregion // ProcessTheAnswerConfirm

        #region BackExecute
        private void BackExecute()
        {
            OnBackSelected();
        }
        #endregion // BackExecute

        #region ProcessTheAnswerConfirm
        /// <summary>
        /// Processes the answer confirm.
        /// </summary>
        /// <param name="result">The result.</param>
        public void ProcessTheAnswerConfirm(WindowClosedEventArgs result)
        {
            // Yes runs the deletion. No, or a dialog closed without a choice, raises BackSelected
            // directly.
            if (result.DialogResult == true)
            {
                DeleteExecute();
            }
            else
            {
                BackSelected(this, EventArgs.Empty);
            }
        }
        #endregion // ProcessTheAnswerConfirm

        #region DeleteExecute
        /// <summary>
        /// Deletes the execute.
        /// </summary>
        private void DeleteExecute()
        {
            try
            {
                // Checked after the confirmation, so the deletion stops with an alert if another
                // user is logged in at that moment.
                if (SessionManager.Instance.VanMasBejelentkezettFelhasznalo())
                {
                    DialogParameters connParameters = new DialogParameters();
                    connParameters.Content = Lokalizacio.Instance.GetUIString("ADABAZIS_TORLES_CONNC");
                    App.Current.SharedDialogService.ShowWindow(connParameters, DialogWindowType.Alert, null);
                    return;
                }


                BeallitasokManager bm = new BeallitasokManager();
                Alapbeallitasok alapbeallitasok = bm.GetAlapbeallitasok();
                // Example: archive folder D:\Arch and identifier 42 give D:\Arch\arch_42.dat, and
                // the second path becomes <install path>\adatbazisok\42.dat.
                var mydbfile = String.Format("{0}\\arch_{1}.dat", alapbeallitasok.ArchivMappa, App.Current.AktualisFelhasznalo.Azonosito);
                var globdbfile = String.Format("{0}\\adatbazisok\\{1}.dat", Infrastructure.ApplicationInstallPath, App.Current.AktualisFelhasznalo.Azonosito);

                UnitOfWorkGlobalDb globalunitOfWork = new UnitOfWorkGlobalDb();
                FelhasznaloEntity felhasznaloEntity = globalunitOfWork.Felhasznalok.GetFelhasznalo(App.Current.AktualisFelhasznalo.Id);
                // The deletion is only staged in this unit of work. It is committed below only
                // after the helper has started.
                globalunitOfWork.Felhasznalok.DeleteFelhasznalo(felhasznaloEntity);

                // The helper waits for this program to exit before it deletes the files, so the
                // user is removed only once the helper has started.
                Process process = App.Current.StartHelper((int)ActionCode.AdabazisTorlesAkcio, mydbfile, globdbfile, Path.GetTempPath());

                if (process != null)
                {
                    // Exit(0) ends the process right after the commit. No dialog or event follows.
                    globalunitOfWork.Commit();
                    Environment.Exit(0);
                }
                else
                {
                    // Without a helper the staged deletion is never committed, and the user stays
                    // on the page.
                    DialogParameters parameters = new DialogParameters();
                    parameters.Content = Lokalizacio.Instance.GetUIString("ADATBAZIS_TORLES_SIKERTELEN");
                    App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Alert, null);
                }
            }
            catch
            {
                DialogParameters parameters = new DialogParameters();
                parameters.Content = Lokalizacio.Instance.GetUIString("ADATBAZIS_TORLES_SIKERTELEN");
                App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Alert, null);
            }
        }
        #endregion // DeleteExecute

        #endregion // CommandExecute
    }
}
