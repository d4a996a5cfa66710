/*
 * Exposes five menu commands, each created on first access and bound to a method that raises one
 * matching parameterless event. The view model does nothing else on a selection, so whatever
 * subscribes to the event performs the action. With no subscriber, a command has no effect.
 */
using System;
using System.Windows.Input;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// Has no access modifier, so it is internal to its assembly; it holds no state besides the
    /// cached commands and event subscriptions.
    /// </summary>
    class KapcsolatMenuViewModel : ViewModelBase
    {
        private ICommand _dijtablazatCommand;
        private ICommand _nemzetkozidijtablazatCommand;
        private ICommand _ugyfelFajlokBetolteseCommand;
        private ICommand _ugyfelSzolgCommand;
        private ICommand _szallitasRendelesCommand;

        public KapcsolatMenuViewModel() : base(false)
        { }
        public ICommand UgyfelFajlokBetolteseCommand
        {
            get
            {
                // The ?? assignment creates the command on its first read and returns that same
                // instance afterwards; each getter below follows this pattern.
                return _ugyfelFajlokBetolteseCommand ?? (_ugyfelFajlokBetolteseCommand = new RelayCommand(OnUgyfelFajlokBetolteseSelected));
            }
        }

        public ICommand UgyfelSzolgCommand
        {
            get
            {
                return _ugyfelSzolgCommand ?? (_ugyfelSzolgCommand = new RelayCommand(OnUgyfelSzolgSelected));
            }
        }
        public ICommand DijtablazatCommand
        {
            get
            {
                return _dijtablazatCommand ?? (_dijtablazatCommand = new RelayCommand(OnDijtablazatSelected));
            }
        }
        public ICommand NemzetkoziDijtablazatCommand
        {
            get
            {
                return _nemzetkozidijtablazatCommand ?? (_nemzetkozidijtablazatCommand = new RelayCommand(OnNemzetkoziDijtablazatSelected));
            }
        }
        public ICommand SzallitasRendelesCommand
        {
            get
            {
                return _szallitasRendelesCommand ?? (_szallitasRendelesCommand = new RelayCommand(OnSzallitasRendelesSelected));
            }
        }
        /// <summary>
        /// The raise methods are protected, so derived classes can fire these events without going
        /// through the commands.
        /// </summary>
        public event EventHandler UgyfelFajlokBetolteseSelected;
        protected void OnUgyfelFajlokBetolteseSelected()
        {
            // The sender is this view model and the args are always EventArgs.Empty, so handlers
            // can tell the choices apart only by which event fired.
            UgyfelFajlokBetolteseSelected?.Invoke(this, EventArgs.Empty);
        }
        public event EventHandler UgyfelSzolgSelected;
        protected void OnUgyfelSzolgSelected()
        {
            UgyfelSzolgSelected?.Invoke(this, EventArgs.Empty);
        }
        public event EventHandler DijtablazatSelected;
        protected void OnDijtablazatSelected()
        {
            DijtablazatSelected?.Invoke(this, EventArgs.Empty);
        }
        public event EventHandler NemzetkoziDijtablazatSelected;
        protected void OnNemzetkoziDijtablazatSelected()
        {
            NemzetkoziDijtablazatSelected?.Invoke(this, EventArgs.Empty);
        }
        public event EventHandler SzallitasRendelesSelected;
        protected void OnSzallitasRendelesSelected()
        {
            SzallitasRendelesSelected?.Invoke(this, EventArgs.Empty);
        }
    }
}
