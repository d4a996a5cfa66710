/*
 * Backs the settings menu. Each menu entry is a lazily created RelayCommand whose handler raises a
 * matching parameterless event, and subscribers decide what to show. Two commands do real work
 * before raising their event. The backup command runs an external helper with the backup action
 * code and waits for it. The restore command asks for confirmation and a password, starts the
 * helper with the restore action code and shuts the application down. Both refuse to run while
 * SessionManager reports other logged-in users. A separate property reports whether the current
 * Windows identity is in the built-in Administrators role.
 */
using System;
using System.Diagnostics;
using System.IO;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using System.Windows.Threading;
using System.Security.Principal;
using Cimiratkitolto.Gui.View;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel.Beallitasok
{
    /// <summary>
    /// Exposes only commands, events and one read-only property, and holds no settings data of its
    /// own.
    /// </summary>
    class BeallitasokMenuViewModel : ViewModelBase
    {
        #region Property

        #region Fields
        /// <summary>
        /// A Parancs események tulajdonságai.
        /// </summary>
        #region Command properties
        #region ReadOnly



        private RelayCommand _archivalasCommand;
        /// <summary>
        /// Backing fields for the commands. Each stays null until its command property is first
        /// read.
        /// </summary>
        private RelayCommand _delDbCommand;
        private RelayCommand _restoreCommand;
        private RelayCommand _saveCommand;
        #endregion //ReadOnly

        #region Non ReadOnly

        /// <summary>
        /// Same lazy pattern as above. Nothing in this class assigns these fields outside their
        /// command getters.
        /// </summary>
        private RelayCommand _alapBeallitasCommand;
        private RelayCommand _cimiratNyomtatasBeallitasCommand;
        private RelayCommand _efjKuldesBeallitasCommand;
        private RelayCommand _figyUzBeallitasCommand;
        private RelayCommand _jelszoCommand;
        private RelayCommand _smtpBeallitasCommand;
        private RelayCommand _tajekoztatoEmailBeallitasCommand;

        #endregion // Non ReadOnly
        #endregion //Command properties
        #region Event properties
        #region SmtpBeallitasSelected

        /// <summary>
        /// Each On… method checks for subscribers before raising, so with no handler attached a
        /// command runs and nothing happens. Every event passes this view model as sender and
        /// EventArgs.Empty.
        /// </summary>
        public event EventHandler SmtpBeallitasSelected;
        protected void OnSmtpBeallitasSelected()
        {
            if (SmtpBeallitasSelected != null)
            {
                SmtpBeallitasSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region FigyUzBeallitasSelected
        public event EventHandler FigyUzBeallitasSelected;
        protected void OnFigyUzBeallitasSelected()
        {
            if (FigyUzBeallitasSelected != null)
            {
                FigyUzBeallitasSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region EfjKuldesBeallitasSelected
        public event EventHandler EfjKuldesBeallitasSelected;
        protected void OnEfjKuldesBeallitasSelected()
        {
            if (EfjKuldesBeallitasSelected != null)
            {
                EfjKuldesBeallitasSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region CimiratNyomtatasBeallitasSelected
        public event EventHandler CimiratNyomtatasBeallitasSelected;
        protected void OnCimiratNyomtatasBeallitasSelected()
        {
            if (CimiratNyomtatasBeallitasSelected != null)
            {
                CimiratNyomtatasBeallitasSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region TajekoztatoEmailBeallitasSelected
        public event EventHandler TajekoztatoEmailBeallitasSelected;
        protected void OnTajekoztatoEmailBeallitasSelected()
        {
            if (TajekoztatoEmailBeallitasSelected != null)
            {
                TajekoztatoEmailBeallitasSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region AlapBeallitasSelected
        public event EventHandler AlapBeallitasSelected;
        protected void OnAlapBeallitasSelected()
        {
            if (AlapBeallitasSelected != null)
            {
                AlapBeallitasSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region ArchivalasSelected
        public event EventHandler ArchivalasSelected;
        protected void OnArchivalasSelected()
        {
            if (ArchivalasSelected != null)
            {
                ArchivalasSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region JelszoSelected
        public event EventHandler JelszoSelected;
        protected void OnJelszoSelected()
        {
            if (JelszoSelected != null)
            {
                JelszoSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region DelDBCommandSelected

        /// <summary>
        /// This class performs no deletion itself; the database-deletion command only raises this
        /// event.
        /// </summary>
        public event EventHandler DelDBCommandSelected;
        protected void OnDelDBCommandSelected()
        {
            if (DelDBCommandSelected != null)
            {
                DelDBCommandSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region SaveCommandSelected
        public event EventHandler SaveCommandSelected;
        protected void OnSaveCommandSelected()
        {
            if (SaveCommandSelected != null)
            {
                SaveCommandSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region RestoreCommandSelected
        /// <summary>
        /// Raised at the end of every RestoreCommandExecute call, whichever branch it took.
        /// </summary>
        public event EventHandler RestoreCommandSelected;
        protected void OnRestoreCommandSelected()
        {
            if (RestoreCommandSelected != null)
            {
                RestoreCommandSelected(this, EventArgs.Empty);
            }
        }
        #endregion
        #endregion //Event properties
        #endregion //Fields

        #endregion //Property

        #region Constructors
        public BeallitasokMenuViewModel()
            : base(false)
        {
        }

        #endregion //Constructors

        #region Commands

        #region SmtpBeallitasCommand
        /// <summary>
        /// Created on first read and cached, so every binding to this property gets the same
        /// command instance. The other command properties below follow the same pattern.
        /// </summary>
        public RelayCommand SmtpBeallitasCommand
        {
            get
            {
                return this._smtpBeallitasCommand ?? (this._smtpBeallitasCommand = new RelayCommand(SmtpBeallitasExecute));
            }
        }

        #endregion //SmtpBeallitasCommand

        #region FigyUzBeallitasCommand
        public RelayCommand FigyUzBeallitasCommand
        {
            get
            {
                return this._figyUzBeallitasCommand ?? (this._figyUzBeallitasCommand = new RelayCommand(FigyUzBeallitasExecute));
            }
        }
        #endregion //FigyUzBeallitasCommand

        #region DelDBCommand
        public RelayCommand DelDBCommand
        {
            get
            {
                return this._delDbCommand ?? (this._delDbCommand = new RelayCommand(DelDBCommandExecute));
            }
        }
        #endregion //DelDBCommand

        #region SaveCommand
        public RelayCommand SaveCommand
        {
            get
            {
                return this._saveCommand ?? (this._saveCommand = new RelayCommand(SaveCommandExecute));
            }
        }
        #endregion //SaveCommand

        #region RestoreCommand
        public RelayCommand RestoreCommand
        {
            get
            {
                return this._restoreCommand ?? (this._restoreCommand = new RelayCommand(RestoreCommandExecute));
            }
        }
        #endregion //RestoreCommand

        #region EfjKuldesBeallitasCommand
        public RelayCommand EfjKuldesBeallitasCommand
        {
            get
            {
                return this._efjKuldesBeallitasCommand ?? (this._efjKuldesBeallitasCommand = new RelayCommand(EfjKuldesBeallitasExecute));
            }
        }
        #endregion //EfjKuldesBeallitasCommand

        #region CimiratNyomtatasBeallitasCommand
        public RelayCommand CimiratNyomtatasBeallitasCommand
        {
            get
            {
                return this._cimiratNyomtatasBeallitasCommand ?? (this._cimiratNyomtatasBeallitasCommand =
                                                                  new RelayCommand(CimiratNyomtatasBeallitasExecute));
            }
        }

        #endregion //CimiratNyomtatasBeallitasCommand

        #region TajekoztatoEmailBeallitasCommand
        public RelayCommand TajekoztatoEmailBeallitasCommand
        {
            get
            {
                return this._tajekoztatoEmailBeallitasCommand ?? (this._tajekoztatoEmailBeallitasCommand =
                                                                  new RelayCommand(TajekoztatoEmailBeallitasExecute));
            }
        }

        #endregion //TajekoztatoEmailBeallitasCommand

        #region AlapBeallitasCommand
        public RelayCommand AlapBeallitasCommand
        {
            get
            {
                return this._alapBeallitasCommand ?? (this._alapBeallitasCommand = new RelayCommand(AlapBeallitasExecute));
            }
        }

        #endregion //AlapBeallitasCommand

        #region ArchivalasCommand
        public RelayCommand ArchivalasCommand
        {
            get
            {
                return this._archivalasCommand ?? (this._archivalasCommand = new RelayCommand(ArchivalasExecute));
            }
        }
        #endregion //ArchivalasCommand

        #region JelszoCommand
        public RelayCommand JelszoCommand
        {
            get
            {
                return this._jelszoCommand ?? (this._jelszoCommand = new RelayCommand(JelszoExecute));
            }
        }
        #endregion //JelszoCommand
        #endregion //Commands

        #region CommandExecutes

        #region SmtpBeallitasExecute
        /// <summary>
        /// Each plain execute handler only forwards to its On… raiser, so commands map one to one
        /// onto events.
        /// </summary>
        private void SmtpBeallitasExecute()
        {
            OnSmtpBeallitasSelected();
        }
        #endregion // SmtpBeallitasExecute

        #region FigyUzBeallitasExecute
        private void FigyUzBeallitasExecute()
        {
            OnFigyUzBeallitasSelected();
        }
        #endregion // FigyUzBeallitasExecute

        #region DelDBCommandExecute
        private void DelDBCommandExecute()
        {

            OnDelDBCommandSelected();
        }
        #endregion // DelDBCommandExecute

        #region bUserAdmin
        /// <summary>
        /// Asks Windows whether the current identity is in the built-in Administrators role. Any
        /// exception while querying the identity or the role yields false instead of propagating.
        /// </summary>
        private static bool IsUserAdministrator()
        {
            //bool value to hold our return value
            bool isAdmin = false;
            try
            {
                WindowsIdentity user = WindowsIdentity.GetCurrent();
                WindowsPrincipal principal = new WindowsPrincipal(user);
                isAdmin = principal.IsInRole(WindowsBuiltInRole.Administrator);
            }
            catch (UnauthorizedAccessException)
            {
                isAdmin = false;
            }
            catch (Exception)
            {
                isAdmin = false;
            }
            return isAdmin;
        }

        /// <summary>
        /// Not cached: every read queries the Windows identity again, and no change notification is
        /// raised for this property.
        /// </summary>
        public bool bUserAdmin
        {
            get
            {
                return IsUserAdministrator();
            }

        }
        #endregion // bUserAdmin

        #region SaveCommandExecute

        /// <summary>
        /// Runs the backup helper synchronously on the calling thread. The busy flag is set and the
        /// dispatcher drained before the blocking wait. The flag is cleared on each exit path: the
        /// other-users early return, success, and inside the failure dialog callback.
        /// </summary>
        private void SaveCommandExecute()
        {
            UnitOfWorkGlobalDb unitOfWork = new UnitOfWorkGlobalDb();
            App.Current.IsBusy = true;


            // Invoking an empty delegate at Background priority blocks until the dispatcher has
            // processed all queued work of higher priority, such as rendering. This lets the busy
            // indicator appear before the UI thread is tied up by the wait below.
            App.Current.Dispatcher.Invoke((DispatcherPriority.Background), new Action(delegate { }));
            // Backup is refused while other users are logged in. The alert lists their names
            // joined with commas, so users A and B appear as "A,B".
            if (SessionManager.Instance.VanMasBejelentkezettFelhasznalo())
            {
                MainWindow.Alert(string.Format(Lokalizacio.Instance.GetUIString("VAN_MAS_BEJELNTKEZETT_FELHASZNALO"), string.Join(",", SessionManager.Instance.GetMasBejelentkezettFelhasznalok())));
                App.Current.IsBusy = false;
                return;
            }

            // Passes the action code, the install folder, its USER\BACKUP subfolder and the system
            // temp path. StartHelper may return null, which the checks below treat as failure.
            Process process = App.Current.StartHelper((int)ActionCode.MentesiAkcio, Infrastructure.ApplicationInstallPath, Infrastructure.ApplicationInstallPath + "\\" + "USER\\BACKUP", Path.GetTempPath());
            if (process != null)
            {
                // Blocks until the helper process ends, and the UI thread cannot respond in the
                // meantime.
                process.WaitForExit();
            }
            // Only exit code 0 counts as success. A null process or any non-zero exit code falls
            // through to the failure dialog.
            if (process != null && process.ExitCode == 0)
            {
                // Cleared before the dialog opens, unlike the failure path, where it is cleared in
                // the dialog callback.
                App.Current.IsBusy = false;

                // SaveCommandSelected is raised only after the user closes this success dialog,
                // never on failure.
                App.Current.SharedDialogService.ShowWindow(new DialogParameters { Content = String.Format(Lokalizacio.Instance.GetUIString("BIZTONSAGIMENTESSIKERES"), Infrastructure.ApplicationInstallPath) }, DialogWindowType.Information, (a) =>
                {
                    OnSaveCommandSelected();
                });
                return;
            }
            var message = String.Format(Lokalizacio.Instance.GetUIString("BIZTONSAGIMENTESSIKERTELEN"), Infrastructure.ApplicationInstallPath);
            var parametersSelect = new DialogParameters { Content = message };

            // On failure the busy flag stays set until this alert is closed, and no event is
            // raised.
            App.Current.SharedDialogService.ShowWindow(parametersSelect, DialogWindowType.Alert, (o) =>
            {

                App.Current.IsBusy = false;

            });
        }
        #endregion // SaveCommandExecute

        #region RestoreCommandExecute
        /// <summary>
        /// Restores from the zip in the same USER\BACKUP folder the backup command hands to the
        /// helper. The restore stops if other users are logged in, the zip is missing, the
        /// confirmation is declined or the password dialog does not return true.
        /// </summary>
        private void RestoreCommandExecute()
        {
            if (!SessionManager.Instance.VanMasBejelentkezettFelhasznalo())
            {
                // Fixed file name inside the backup folder used by SaveCommandExecute.
                string zipFile = Infrastructure.ApplicationInstallPath + "\\" + "USER\\BACKUP\\cimiratkitolto_backup.zip";
                if (File.Exists(zipFile))
                {
                    FileInfo info = new FileInfo(zipFile);

                    // The confirmation text shows the zip's file creation date in short date
                    // format.
                    App.Current.SharedDialogService.ShowWindow(new DialogParameters { Content = String.Format(Lokalizacio.Instance.GetUIString("VISSZA_ALLITAS_MEGEROSITES"), info.CreationTime.ToShortDateString()) }, DialogWindowType.Confirm, (a) =>
                    {
                        // DialogResult is nullable. Closing the dialog without a choice leaves it
                        // null and counts as No.
                        if (a.DialogResult != null && (bool)a.DialogResult == true)
                        {
                            PasswordDialog passwordDialog = new PasswordDialog();
                            // ShowDialog is modal and blocks until the password dialog closes.
                            // Only a true result lets the restore proceed.
                            passwordDialog.ShowDialog();
                            if (passwordDialog.DialogResult != null && (bool)passwordDialog.DialogResult == true)
                            {
                                // Unlike the backup call, the restore helper gets an empty string
                                // as its third argument.
                                Process process = App.Current.StartHelper((int)ActionCode.VisszaALlitasiAkcio, Infrastructure.ApplicationInstallPath, String.Empty, Path.GetTempPath());
                                if (process != null)
                                {
                                    // The application shuts down as soon as the helper has
                                    // started, without waiting for it. If StartHelper returns
                                    // null, nothing happens and no message is shown.
                                    App.Current.Shutdown();
                                }
                            }
                        }
                    });

                }
                else
                {
                    MainWindow.Alert(Lokalizacio.Instance.GetUIString("NINCS_BIZTONSAGI_MENTES"));
                }
            }
            else
            {
                MainWindow.Alert(String.Format(Lokalizacio.Instance.GetUIString("VAN_MAS_BEJELNTKEZETT_FELHASZNALO"), string.Join(",", SessionManager.Instance.GetMasBejelentkezettFelhasznalok())));
            }
            // Raised on every path, including after the alerts, so subscribers cannot tell from
            // this event whether a restore was started.
            OnRestoreCommandSelected();
        }
        #endregion // RestoreCommandExecute

        #region EfjKuldesBeallitasExecute
        private void EfjKuldesBeallitasExecute()
        {
            OnEfjKuldesBeallitasSelected();
        }
        #endregion // EfjKuldesBeallitasExecute

        #region CimiratNyomtatasBeallitasExecute
        private void CimiratNyomtatasBeallitasExecute()
        {
            OnCimiratNyomtatasBeallitasSelected();
        }
        #endregion // CimiratNyomtatasBeallitasExecute

        #region TajekoztatoEmailBeallitasExecute
        private void TajekoztatoEmailBeallitasExecute()
        {
            OnTajekoztatoEmailBeallitasSelected();
        }
        #endregion // TajekoztatoEmailBeallitasExecute

        #region AlapBeallitasExecute
        private void AlapBeallitasExecute()
        {
            OnAlapBeallitasSelected();
        }
        #endregion // AlapBeallitasExecute

        #region ArchivalasExecute
        private void ArchivalasExecute()
        {
            OnArchivalasSelected();
        }
        #endregion // ArchivalasExecute

        #region JelszoExecute
        private void JelszoExecute()
        {
            OnJelszoSelected();
        }
        #endregion // JelszoExecute
        #endregion // Command Excutes
    }
}
