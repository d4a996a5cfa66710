/*
 * Serves as the view model for one extra-service panel, whose Status drives both IsChecked and the
 * StatusText key. ClickCommand moves Status through a fixed cycle and then raises PanelValtozott
 * with the panel's code and its new status. A flag suppresses a nested raise of the event while
 * its handlers are still running.
 */
using Cimiratkitolto.Gui.ViewModel;
using System;
using System.Windows.Input;
using System.Windows.Media.Imaging;

namespace Cimiratkitolto.Gui.Wizard.Alapbeallitasok.Model
{
    public class ucKulonszolgaltatasBeallitas : ViewModelBase
    {
        /// <summary>
        /// Raised after each click with the panel's code and its new status. It is not raised again
        /// while a handler for this panel is still running.
        /// </summary>
        public event KulonszolgaltatasValtozottEventHandler PanelValtozott;

        public ucKulonszolgaltatasBeallitas()
            : base(false)
        {
        }

        public BitmapImage Ikon
        {
            get { return _ikon; }
            set { _ikon = value; OnPropertyChanged("Ikon"); }
        }

        public KulonszolgBeallitasStatus Status
        {
            get { return _status; }
            set { 
                _status = value;
                // IsChecked is derived here and is true only for the Kivalasztott status. It is
                // notified together with Status and StatusText.
                IsChecked = value == KulonszolgBeallitasStatus.Kivalasztott;
                OnPropertyChanged("IsChecked");
                OnPropertyChanged("Status");
                OnPropertyChanged("StatusText");
            }
        }

        public string StatusText
        {
            get
            {
                // Returns a fixed key for each status rather than display text, and any value
                // outside the three known ones maps to the ISMERETLEN key.
                switch (_status)
                {
                    case KulonszolgBeallitasStatus.Kivalasztott:
                        return "KULONSZOLG_STATUS_KIVALASZTOTT";
                    case KulonszolgBeallitasStatus.Megjelenhet:
                        return "KULONSZOLG_STATUS_MEGJELENHET";
                    case KulonszolgBeallitasStatus.Tiltott:
                        return "KULONSZOLG_STATUS_TILTOTT";
                    default:
                        return "KULONSZOLG_STATUS_ISMERETLEN";
                }
            }
        }

        public bool IsChecked { get; set; }

        public string Megnevezes { get; set; }

        public string KszolgKod { get; set; }

        public ICommand ClickCommand
        {
            get
            {
                return _clickCommand ?? (_clickCommand = new RelayCommand(OnClickCommand, () => { return true;}));
            }
        }

        private void OnClickCommand()
        {
            // Each click moves the status one step: Megjelenhet becomes Kivalasztott, and Tiltott
            // becomes Megjelenhet. Kivalasztott becomes Megjelenhet for the five listed codes and
            // Tiltott for any other code. Any other status is left as it is, but the event below
            // is still raised.
            switch (Status)
            {
                case KulonszolgBeallitasStatus.Megjelenhet:
                    Status = KulonszolgBeallitasStatus.Kivalasztott;
                    IsChecked = true;
                    break;
                case KulonszolgBeallitasStatus.Tiltott:
                    Status = KulonszolgBeallitasStatus.Megjelenhet;
                    IsChecked = false;                    
                    break;
                case KulonszolgBeallitasStatus.Kivalasztott:
                    if (KszolgKod == "K_TER" || KszolgKod == "K_EKE" || KszolgKod == "K_EXT" || KszolgKod == "K_IDO" || KszolgKod == "K_IDO1")
                    {
                        Status = KulonszolgBeallitasStatus.Megjelenhet;
                    }
                    else
                    {
                        Status = KulonszolgBeallitasStatus.Tiltott;
                    }
                    break;
            }

            OnPanelValtozott(KszolgKod, Status);
            this.OnPropertyChanged("IsChecked");
        }
        protected virtual void OnPanelValtozott(string kod, KulonszolgBeallitasStatus st)
        {
            // The flag is cleared while the handlers run, so a handler that triggers another click
            // on this panel does not raise the event again in a nested call.
            if (PanelValtozott != null && _isRaiseEvent)
            {
                _isRaiseEvent = false;
                PanelValtozott(this, new KulonszolgaltatasValtozottEventArgs(kod, st));
                _isRaiseEvent = true;
            }
        }

        private RelayCommand _clickCommand;
        private BitmapImage _ikon;
        private KulonszolgBeallitasStatus _status;
        private bool _isRaiseEvent = true;

        public class KulonszolgaltatasValtozottEventArgs : EventArgs
        {

            public KulonszolgaltatasValtozottEventArgs(string pKulonszolgaltatasKod, KulonszolgBeallitasStatus pStatus)
            {
                KulonszolgaltasKod = pKulonszolgaltatasKod;
                Status = pStatus;
            }
            public string KulonszolgaltasKod { get; set; }
            public KulonszolgBeallitasStatus Status { get; set; }
        }

        public delegate void KulonszolgaltatasValtozottEventHandler(object sender, KulonszolgaltatasValtozottEventArgs e);
    }
}
