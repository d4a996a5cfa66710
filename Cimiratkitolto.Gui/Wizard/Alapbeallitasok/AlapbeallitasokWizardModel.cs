/*
 * Holds the basic settings edited by a two-step wizard and saves them. The constructor loads the
 * stored settings through a BeallitasokManager, so every step binds to the same Alapbeallitas
 * object. Finish writes that object back and shows a localized alert for success or failure.
 * IsValid raises PropertyChanged only when its value actually changes, so the wizard hears about
 * each validity update once.
 */
using System;
using System.ComponentModel;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Wizard.WizardControl;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui.Wizard.Alapbeallitasok
{
    public class AlapbeallitasokWizardModel : INotifyPropertyChanged, IWizardBusinessObject
    {
        private bool _isValid;

        /// <summary>
        /// Alapbeallitas is always null on a fresh instance, so an empty settings object is created
        /// first and then replaced by what GetAlapbeallitasok returns. The manager is disposed
        /// before the constructor ends.
        /// </summary>
        public AlapbeallitasokWizardModel()
        {
            if (Alapbeallitas == null)
            {
                Alapbeallitas = new Cimiratkitolto.Model.Alapbeallitasok();
            }
            using (var manager = new BeallitasokManager())
            {
                this.Alapbeallitas = manager.GetAlapbeallitasok();
            }
        }

        public Cimiratkitolto.Model.Alapbeallitasok Alapbeallitas { get; set; }

        public bool IsValid
        {
            get
            {
                return _isValid;
            }

            set
            {
                if (_isValid == value) return;
                _isValid = value;
                OnPropertyChanged("IsValid");
            }
        }

        public void Cancel()
        {
        }

        public void Dispose()
        {
        }

        /// <summary>
        /// Any exception from saving, or from showing the success alert, is caught and reported
        /// with the failure alert instead. The exception is not rethrown.
        /// </summary>
        public void Finish()
        {
            try
            {
                using (var manager = new BeallitasokManager())
                {
                    manager.SavAlapbeallitasok(Alapbeallitas);

                    var dialogParameter = new Telerik.Windows.Controls.DialogParameters { Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_MENTVE") };
                    App.Current.SharedDialogService.ShowWindow(dialogParameter, DialogWindowType.Alert, null);
                }
            }
            catch (Exception ex)
            {
                var dialogParameters = new Telerik.Windows.Controls.DialogParameters() { Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_NEM_MENTVE") };
                App.Current.SharedDialogService.ShowWindow(dialogParameters, DialogWindowType.Alert, null);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
