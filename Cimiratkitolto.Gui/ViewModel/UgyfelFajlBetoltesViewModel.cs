using System;
using System.Windows.Input;
using Cimiratkitolto.Logic;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// Kapcsolat / loading the client files by hand: loads the master-data files and the client
    /// files waiting in their folders (UpdateManager.UpdateGlobalAndLocal). The main window shows
    /// the progress and the result, as for the load at start-up.
    /// </summary>
    public class UgyfelFajlBetoltesViewModel : ViewModelBase
    {
        private ICommand _betoltesCommand;
        private ICommand _visszaCommand;

        public UgyfelFajlBetoltesViewModel()
            : base(false)
        {
        }

        public event EventHandler VisszalepesRequested;

        public ICommand BetoltesCommand
        {
            get
            {
                if (_betoltesCommand == null)
                    _betoltesCommand = new RelayCommand(Betoltes);

                return _betoltesCommand;
            }
        }

        public ICommand VisszaCommand
        {
            get
            {
                if (_visszaCommand == null)
                    _visszaCommand = new RelayCommand(Vissza);

                return _visszaCommand;
            }
        }

        private void Betoltes()
        {
            UpdateManager.Instance.UpdateGlobalAndLocal();
        }

        private void Vissza()
        {
            if (VisszalepesRequested != null)
            {
                VisszalepesRequested(this, EventArgs.Empty);
            }
        }
    }
}
