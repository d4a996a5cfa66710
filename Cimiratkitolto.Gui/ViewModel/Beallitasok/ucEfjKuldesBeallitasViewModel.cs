/*
 * Backs a view for editing EFJ sending settings: channel, target folder, document printing and
 * automatic sending flags. Values are loaded through BeallitasokManager on construction, edited
 * through bound properties, and written back on save. Leaving compares the edited values with the
 * stored ones and asks for confirmation only when they differ. Outcomes reach the owning view
 * through BackSelected and SaveSelected, each raised directly or from a dialog-service callback.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel.Beallitasok
{
    internal class ucEfjKuldesBeallitasViewModel : ViewModelBase
    {
        /// <summary>
        /// The manager is disposed right after the read; assigning through the property setters
        /// raises change notifications for each loaded value.
        /// </summary>
        public ucEfjKuldesBeallitasViewModel() : base(false)
        {
            EfjKuldesBeallitas test;
            using (BeallitasokManager mgr = new BeallitasokManager())
                test = mgr.GetEfjKuldesBeallitas();
            // Validate runs here only if the stored channel differs from the field's default
            // value, because the setter skips unchanged values.
            this.Csatorna = test.Csatorna;
            this.Mappa = test.CelMappa;
            this.BIZ = test.BizonylatNyomtatas;
            this.EFJAUTO = test.EFJAutoKuldes;

        }

        #region private fields
        private RelayCommand _backCommand;
        private RelayCommand _folderCommand;
        private RelayCommand _saveCommand;
        EfjCsatorna _csatorna;
        bool _isValid;

        #endregion

        #region Commands
        /// <summary>
        /// Each command is created on first access and the same instance is returned afterwards.
        /// </summary>
        public RelayCommand BackCommand
        {
            get
            {
                if (_backCommand == null)
                {
                    _backCommand = new RelayCommand(this.BackExecute);
                }
                return _backCommand;
            }
        }

        public RelayCommand SaveCommand
        {
            get
            {
                if (_saveCommand == null)
                {
                    _saveCommand = new RelayCommand(this.SaveExecute);
                }
                return _saveCommand;
            }
        }
        public RelayCommand FolderCommand
        {
            get
            {
                if (_folderCommand == null)
                {
                    _folderCommand = new RelayCommand(this.FolderExecute);
                }
                return _folderCommand;
            }
        }

        /// <summary>
        /// Builds a snapshot from the current fields and compares it with the freshly read stored
        /// settings.
        /// </summary>
        private void BackExecute()
        {
            EfjKuldesBeallitas ujbeall = new EfjKuldesBeallitas() { BizonylatNyomtatas = this.BIZ, EFJAutoKuldes = this.EFJAUTO, CelMappa = this.Mappa, Csatorna = this.Csatorna };
            using (BeallitasokManager mgr = new BeallitasokManager())
            {
                EfjKuldesBeallitas jelenlegi = mgr.GetEfjKuldesBeallitas();
                // Equal settings raise BackSelected at once; otherwise the confirm dialog decides
                // through ProcessTheAnswer.
                if (mgr.EFJKuldesBeallitasEgyezik(ujbeall, jelenlegi))
                {
                    OnBackSelected();
                }
                else
                {
                    DialogParameters dialogp = new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("KILEPES_FIGYELMEZTETES") };
                    App.Current.SharedDialogService.ShowWindow(dialogp, DialogWindowType.Confirm, this.ProcessTheAnswer);
                }
            }
        }

        /// <summary>
        /// The folder check runs first so a folder that cannot be created stops the save before
        /// anything is written.
        /// </summary>
        private void SaveExecute()
        {
            // The if covers the whole try/catch that follows; a null or invalid path makes
            // CreateDirectory throw and lands in the catch.
            if (!Directory.Exists(this.Mappa))
                try
                {
                    Directory.CreateDirectory(this.Mappa);
                }
                catch
                {
                    DialogParameters dialogp = new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("EFJ_NEM_SIKERULT_LETREHOZNI") };
                    App.Current.SharedDialogService.ShowWindow(dialogp, DialogWindowType.Alert, null);
                    return;
                }

            // Failures in saving or in showing the success alert are caught together, show the
            // error alert, and leave SaveSelected unraised.
            try
            {
                EfjKuldesBeallitas ujbeall = new EfjKuldesBeallitas() { BizonylatNyomtatas = this.BIZ, EFJAutoKuldes = this.EFJAUTO, CelMappa = this.Mappa, Csatorna = this.Csatorna };
                using (BeallitasokManager mgr = new BeallitasokManager())
                {
                    mgr.SaveEfjKuldesBeallitas(ujbeall);
                    DialogParameters dialogp = new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("BEALLITAS_MENTES_SIKER") };

                    // SaveSelected is raised from this alert's callback, not directly after
                    // saving.
                    App.Current.SharedDialogService.ShowWindow(dialogp, DialogWindowType.Alert, this.ProcessTheAnswerSaved);
                }

            }
            catch 
            {
                DialogParameters dialogp2 = new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("BEALLITAS_MENTES_HIBA") };
                App.Current.SharedDialogService.ShowWindow(dialogp2, DialogWindowType.Alert, null);
            }
        }

        private void FolderExecute()
        {
            // The current folder is preselected; the result comes back through ProcessFolder.
            FolderBrowserDialog fbd = new FolderBrowserDialog() { Description = Lokalizacio.Instance.GetUIString("VALASSZON_MAPPAT"), SelectedPath = this.Mappa };
            App.Current.SharedDialogService.ShowFolderDialog(fbd, ProcessFolder);
        }
        #endregion

        #region events
        /// <summary>
        /// Raised after an unchanged exit or after the user confirms leaving with unsaved changes.
        /// </summary>
        public event EventHandler BackSelected;
        protected void OnBackSelected()
        {
            if (this.BackSelected != null)
            {
                this.BackSelected(this, EventArgs.Empty);
            }
        }

        public event EventHandler SaveSelected;
        protected void OnSaveSelected()
        {
            if (this.SaveSelected != null)
            {
                this.SaveSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region properties
        #region Mappa
        string mappa;
        /// <summary>
        /// Notifies on every assignment, even when the value is unchanged, as do BIZ and EFJAUTO.
        /// </summary>
        public string Mappa
        {
            get { return mappa; }
            set
            {
                mappa = value;
                OnPropertyChanged("Mappa");
            }
        }
        #endregion

        public bool IsValid
        {
            get { return _isValid; }
            set
            {
                if (_isValid != value)
                {
                    _isValid = value;
                    OnPropertyChanged("IsValid");
                }
            }
        }

        /// <summary>
        /// A real change revalidates and also raises notifications for FeladoEmail and CimzettEmail
        /// so bindings on those names refresh.
        /// </summary>
        public EfjCsatorna Csatorna
        {
            get { return _csatorna; }
            set
            {
                if (_csatorna != value)
                {
                    _csatorna = value;
                    Validate();
                    this.OnPropertyChanged("Csatorna");
                    this.OnPropertyChanged("FeladoEmail");
                    this.OnPropertyChanged("CimzettEmail");
                }
            }
        }
        bool bIZ;
        public bool BIZ 
        { 
            get
            {
                return this.bIZ;
            }
            set
            {
                this.bIZ = value;
                OnPropertyChanged("BIZ");
            }
        }

        bool eFJAUTO;
        public bool EFJAUTO
        {
            get
            {
                return this.eFJAUTO;
            }
            set
            {
                this.eFJAUTO = value;
                OnPropertyChanged("EFJAUTO");
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Assigns IsValid from the overall result of the base Validator; the IsValid setter
        /// notifies only when the value flips.
        /// </summary>
        private void Validate()
        {
            this.IsValid = this.Validator.ValidateAll().IsValid;
        }
        #endregion

        #region callbacks
        /// <summary>
        /// Mappa changes only when the dialog returns OK, but validation runs after every close.
        /// </summary>
        public void ProcessFolder(FolderBrowserDialog dialog, DialogResult res)
        {
            if (res == DialogResult.OK)
            {
                this.Mappa = dialog.SelectedPath;
            }
            Validate();
        }
        #region ProcessTheAnswer

        /// <summary>
        /// Only an explicit true from the confirm dialog leaves; false or null keeps the user on
        /// the view.
        /// </summary>
        public void ProcessTheAnswer(WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
            {
                OnBackSelected();
            }
        }
        #endregion

        #region ProcessTheAnswerSaved

        /// <summary>
        /// Raises SaveSelected whatever the alert's result is.
        /// </summary>
        public void ProcessTheAnswerSaved(WindowClosedEventArgs result)
        {
            OnSaveSelected();
        }
        #endregion
        #endregion
    }
}
