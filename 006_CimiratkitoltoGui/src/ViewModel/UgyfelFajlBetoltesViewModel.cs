using System;
using System.Windows.Input;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// Kapcsolat / loading the client files by hand: loads the master-data files and the client
    /// files waiting in their folders (UpdateManager.UpdateGlobalAndLocal). The main window shows
    /// the progress and the result, as for the load at start-up. Like that load, the client files
    /// are not loaded while a list is open.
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
            if (FeladojegyzekManager.Instance.VanNyitottFeladojegyzek())
            {
                var dp = new Telerik.Windows.Controls.DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("VAN_NYITOTT_JEGYZEK")
                };
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert);
                return;
            }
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
