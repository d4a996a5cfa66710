/*
 * View model for one selectable service panel: it exposes an icon, a name, and checked, enabled
 * and visible flags that notify bindings through OnPropertyChanged, plus a click command. When the
 * command runs, it raises PanelValtozott with the panel's code and an add or remove action chosen
 * from IsChecked. A flag stops the event from being raised again while a handler is still running.
 */
using System;
using System.Windows.Media.Imaging;
using System.Windows.Input;

namespace Cimiratkitolto.Gui.ViewModel
{
    public class ucKulonszolgaltatasPanelModel : ViewModelBase
    {
        public ucKulonszolgaltatasPanelModel()
            : base(false)
        {

        }

        private RelayCommand _clickCommand;
        private BitmapImage _ikon;
        private string _megnevezes;
        /// <summary>
        /// All three flags start true, so a new panel is checked, enabled and visible until
        /// something sets them.
        /// </summary>
        private bool _IsChecked=true;
        private bool _IsEnabled=true;
        private bool _IsVisible=true;
        public BitmapImage Ikon
        {
            get
            {
                return _ikon;
            }
            set
            {
                _ikon = value;
                OnPropertyChanged("Ikon");
            }
        }
        public bool IsEnabled
        {
            get
            {
                return _IsEnabled;
            }
            set
            {
                _IsEnabled = value;
                OnPropertyChanged("IsEnabled");
            }
        }
        public bool IsVisible
        {
            get
            {
                return _IsVisible;
            }
            set
            {
                _IsVisible = value;
                OnPropertyChanged("IsVisible");
            }
        }
        public bool IsChecked
        {
            get { return _IsChecked; }
            set { _IsChecked = value; OnPropertyChanged("IsChecked"); }
        }
        public ICommand ClickCommand
        {
            get
            {
                // Built on first read and reused; its can-execute is always true, so the command
                // never disables itself and does not consult IsEnabled.
                return _clickCommand ?? (_clickCommand = new RelayCommand(
                                                () => OnClickCommand(),
                                                () => true));
            }
        }
        public string Megnevezes
        {
            get { return _megnevezes; }
            set { _megnevezes = value; OnPropertyChanged("Megnevezes"); }

        }
        public string KszolgKod { get; set; }

        public event KulonszolgaltatasValtozottEventHandler PanelValtozott;
        private bool _isRaiseEvent = true;
        private void OnClickCommand()
        {

            // IsChecked is read when the command runs: true sends Felvesz, false sends Eltavolit,
            // together with KszolgKod, which is null if never set.
            OnPanelValtozott(KszolgKod, IsChecked ? KulonszolgaltatasValtozottEventArgs.KulonszolgaltatasAkcio.Felvesz : KulonszolgaltatasValtozottEventArgs.KulonszolgaltatasAkcio.Eltavolit);
        }
        protected virtual void OnPanelValtozott(string kod, KulonszolgaltatasValtozottEventArgs.KulonszolgaltatasAkcio akcio)
        {
            if (PanelValtozott != null)
            {
                // While handlers run the flag is false, so a nested click on this panel raises
                // nothing; if a handler throws, the flag stays false and later clicks raise
                // nothing either.
                if (this._isRaiseEvent == true)
                {
                    this._isRaiseEvent = false;

                    PanelValtozott(this, new KulonszolgaltatasValtozottEventArgs(kod, akcio));
                    this._isRaiseEvent = true;
                }
            }
        }

        public class KulonszolgaltatasValtozottEventArgs : EventArgs
        {
            public enum KulonszolgaltatasAkcio
            { Felvesz, Eltavolit }

            public KulonszolgaltatasValtozottEventArgs(string pKulonszolgaltatasKod, KulonszolgaltatasAkcio pAkcio)
            {
                KulonszolgaltasKod = pKulonszolgaltatasKod;
                Akcio = pAkcio;
            }

            public string KulonszolgaltasKod { get; set; }

            public KulonszolgaltatasAkcio Akcio { get; set; }
        }
        public delegate void KulonszolgaltatasValtozottEventHandler(object sender, KulonszolgaltatasValtozottEventArgs e);
    }
}
