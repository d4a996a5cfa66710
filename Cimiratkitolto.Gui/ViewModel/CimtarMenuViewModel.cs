/*
 * Backs the address-directory menu with two commands. Each command's RelayCommand is created on
 * first read and kept; executing it raises the matching event with empty arguments. The owner of
 * this view model subscribes to those events and decides what to show, so no navigation logic
 * lives here.
 */
using System;
using System.Windows.Input;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// Címtár menüpont ViewModel.
    /// </summary>
    class CimtarMenuViewModel : ViewModelBase
    {
        #region Konstruktorok

        public CimtarMenuViewModel() : base(false)
        {
        }

        #endregion Konstruktorok

        #region DelegateCommand

        private ICommand _partnerekCommand;

        public ICommand PartnerekCommand
        {
            // The command is created on first access and cached, so every binding gets the same
            // instance.
            get { return _partnerekCommand ?? (_partnerekCommand = new RelayCommand(OnPartnerekSelected)); }
        }

        private ICommand _nemzetkoziPartnerekCommand;

        public ICommand NemzetkoziPartnerekCommand
        {
            get { return _nemzetkoziPartnerekCommand ?? (_nemzetkoziPartnerekCommand = new RelayCommand(OnNemzetkoziPartnerekSelected)); }
        }
        #endregion DelegateCommand

        #region Eventek

        /// <summary>
        /// Partnerlista kiválasztása után kiváltódó esemény.
        /// </summary>
        public event EventHandler PartnerekSelected;

        private void OnPartnerekSelected()
        {
            // The null check lets the command run harmlessly when nobody has subscribed.
            if (this.PartnerekSelected != null)
                this.PartnerekSelected(this, EventArgs.Empty);
        }

        /// <summary>
        /// Nemzetköziek választása után kiváltódó esemény.
        /// </summary>
        public event EventHandler NemzetkoziPartnerekSelected;

        private void OnNemzetkoziPartnerekSelected()
        {
            if (this.NemzetkoziPartnerekSelected != null)
                this.NemzetkoziPartnerekSelected(this, EventArgs.Empty);
        }
        #endregion Eventek

    }
}
