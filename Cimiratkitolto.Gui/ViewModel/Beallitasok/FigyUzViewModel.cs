/*
 * Edits the warning-message settings. The constructor loads them once through BeallitasokManager
 * into four bindable properties: two flags and two nullable counts. Going back compares the edited
 * values with a fresh copy from storage and asks for confirmation only if they differ. Saving
 * writes a new settings object, notifies the email manager and goes back after the user closes the
 * alert. Empty numeric fields become 0 on both paths, and navigation happens only by raising
 * BackSelected.
 */
using System;
using System.Linq.Expressions;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel.Beallitasok
{
    class FigyUzViewModel : ViewModelBase
    {
        #region Property
        #region Field

        /// <summary>
        /// Settings loaded in the constructor. BackExecute overwrites its values with the current
        /// edits before comparing, so after a Back it no longer holds what was loaded.
        /// </summary>
        private readonly FigyelmeztetoUzenetBeallitas oFigy;

        #region Command properties
        #region NoCommand
        private RelayCommand _backCommand;
        private RelayCommand _saveCommand;

        #endregion // NoCommand

        #region YesCommand

        #endregion // YesCommand
        #endregion //Command properties

        #region Event properties
        #region BackSelected

        public event EventHandler BackSelected;
        protected void OnBackSelected()
        {
            if (BackSelected != null)
            {
                BackSelected(this, EventArgs.Empty);
            }
        }
        #endregion // BackSelected

        #region SaveSelected

        public event EventHandler SaveSelected;
        protected void OnSaveSelected()
        {
            if (SaveSelected != null)
            {
                SaveSelected(this, EventArgs.Empty);
            }
        }
        #endregion // BackSelected

        #endregion //Event properties

        #endregion // Field

        #region DB

        /// <summary>
        /// Nullable so an emptied input field can be represented. Null is turned into 0 when
        /// comparing or saving; NAP below works the same way.
        /// </summary>
        private int? dB;
        public int? DB
        {
            get { return dB; }
            set
            {
                dB = value;
                OnPropertyChanged("DB");
            }
        }

        #endregion DB

        #region FJNYIT

        private bool fJNYIT;
        public bool FJNYIT
        {
            get { return fJNYIT; }
            set
            {
                fJNYIT = value;
                OnPropertyChanged("FJNYIT");
            }
        }

        #endregion FJNYIT

        #region KROGZ

        private bool kROGZ;
        public bool KROGZ
        {
            get { return kROGZ; }
            set
            {
                kROGZ = value;
                OnPropertyChanged("KROGZ");
            }
        }

        #endregion KROGZ

        #region NAP

        private int? nap;
        public int? NAP
        {
            get { return nap; }
            set
            {
                nap = value;
                OnPropertyChanged("NAP");
            }
        }

        #endregion NAP

        #endregion //Property
        #region Constructors
        /// <summary>
        /// Each property assignment raises PropertyChanged, so the view starts out showing the
        /// stored values.
        /// </summary>
        public FigyUzViewModel()
            : base(false)
        {            
            using (BeallitasokManager bm = new BeallitasokManager())
            {
                oFigy = bm.GetFigyelmeztetoUzenetBeallitas();
            }
            FJNYIT = oFigy.bUjFeladojegyzekNyitasakor;
            KROGZ = oFigy.bUjKuldemenyRogzitesekor;
            DB = oFigy.iDarab;
            NAP = oFigy.iNap;
        }

        #endregion //Constructors
        #region Commands
        #region BackCommand
        public RelayCommand BackCommand
        {
            get
            {
                return this._backCommand ?? (this._backCommand = new RelayCommand(BackExecute));
            }
        }

        #endregion //BackCommand

        #region SaveCommand
        public RelayCommand SaveCommand
        {
            get
            {
                return this._saveCommand ?? (this._saveCommand = new RelayCommand(SaveExecute));
            }
        }
        #endregion //SaveCommand
        #endregion //Commands

        #region CommandExecutes
        #region BackExecute
        /// <summary>
        /// Decides whether leaving the page needs confirmation. Example: stored iNap is 5 and NAP
        /// has been cleared to null. oFigy.iNap becomes 0, the fresh copy still has 5, the
        /// comparison fails and the confirm dialog opens.
        /// </summary>
        private void BackExecute()
        {
            oFigy.bUjFeladojegyzekNyitasakor = FJNYIT;
            oFigy.bUjKuldemenyRogzitesekor = KROGZ;
            if (!DB.HasValue)
                oFigy.iDarab = 0;
            else
                oFigy.iDarab = DB.Value;

            oFigy.iNap = !NAP.HasValue ? 0 : NAP.Value;

            FigyelmeztetoUzenetBeallitas eredetiFigy;
            using (BeallitasokManager bm = new BeallitasokManager())
            {
                // A fresh read is needed because oFigy has just been overwritten with the edits.
                eredetiFigy = bm.GetFigyelmeztetoUzenetBeallitas();

                if (bm.FigyelmeztetoUzenetBeallitasEgyezik(eredetiFigy, oFigy))
                { 
                    OnBackSelected();
                }
                else
                {
                    DialogParameters parameters = new DialogParameters();
                    parameters.Content = Lokalizacio.Instance.GetUIString("BEALL_RAKERDEZES");
                    // Navigation continues in ProcessTheAnswer, and only if the user confirms.
                    App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Confirm, ProcessTheAnswer);
                }
            }
        }
        #endregion // BackExecute

        #region SaveExecute
        private void SaveExecute()
        {
            try
            {
                // Builds a new object instead of reusing oFigy, so oFigy keeps whatever
                // BackExecute last wrote into it.
                FigyelmeztetoUzenetBeallitas beallitas = new Model.FigyelmeztetoUzenetBeallitas();
                beallitas.bUjFeladojegyzekNyitasakor = FJNYIT;
                beallitas.bUjKuldemenyRogzitesekor = KROGZ;

                if (!DB.HasValue)
                    beallitas.iDarab = 0;
                else
                    beallitas.iDarab = DB.Value;

                beallitas.iNap = !NAP.HasValue ? 0 : NAP.Value;

                using (BeallitasokManager bm = new BeallitasokManager())
                {                    
                    bm.SaveFigyelmeztetoUzenetBeallitas(beallitas);
                    // This runs inside the try. If it throws, the not-saved alert appears even
                    // though SaveFigyelmeztetoUzenetBeallitas has already completed.
                    App.Current.EmailManager.SmtpBeallitasokValtoztak();
                    DialogParameters parameters = new DialogParameters { Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_MENTVE") };
                    App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Alert, ProcessTheAnswerSaved);
                }
            }
            catch
            {
                // Any exception keeps the user on the page with an alert, and no event is raised.
                DialogParameters parameters = new DialogParameters { Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_NEM_MENTVE") };
                App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Alert, null);
            }
        }
        #endregion // SaveExecute

        #region ProcessTheAnswer

        /// <summary>
        /// Processes the answer.
        /// </summary>
        /// <param name="result">The result.</param>
        public void ProcessTheAnswer(WindowClosedEventArgs result)
        {
            // DialogResult is nullable, so null or false keeps the user on the page.
            if (result.DialogResult == true)
            {
                OnBackSelected();
            }
        }
        #endregion // ProcessTheAnswer

        #region ProcessTheAnswerSaved

        public void ProcessTheAnswerSaved(WindowClosedEventArgs result)
        {
            // Goes back however the alert was closed.
            OnBackSelected();
        }
        #endregion // ProcessTheAnswerSaved
        #endregion //CommandExecutes
    }
}
