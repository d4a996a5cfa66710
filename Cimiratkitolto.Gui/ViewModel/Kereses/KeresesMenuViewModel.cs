/*
 * Offers four menu commands that only raise a matching parameterless event and leave the response
 * to whoever subscribes. Each command is created on the first read of its property and then
 * reused, and each handler passes this instance as sender with EventArgs.Empty.
 */
using Cimiratkitolto.Logic.Common;
using System;
using System.Windows.Input;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    internal class KeresesMenuViewModel : ViewModelBase
    {
        #region Fields

        /// <summary>
        /// Each backing field stays null until its property is first read; after that the same
        /// command instance is returned.
        /// </summary>
        private ICommand _keresesCommand;
        private ICommand _nemzetkoziKeresesCommand;
        private ICommand _lezartFeladoJegyzekCommand;
        private ICommand _nemzetkoziLezartFeladoJegyzekCommand;

        #endregion Fields

        #region Constructors

        public KeresesMenuViewModel()
            : base(false)
        {
        }

        #endregion Constructors

        #region Properties

        public ICommand KeresesCommand
        {
            // The null-coalescing assignment builds the RelayCommand once, so repeated reads by
            // bindings get one shared command bound to OnKeresesSelected; the other three
            // properties follow the same pattern.
            get { return _keresesCommand ?? (_keresesCommand = new RelayCommand(OnKeresesSelected)); }
        }

        public ICommand NemzetkoziKeresesCommand
        {
            get { return _nemzetkoziKeresesCommand ?? (_nemzetkoziKeresesCommand = new RelayCommand(OnNemzetkoziKeresesSelected)); }
        }

        public ICommand LezartFeladoJegyzekCommand
        {
            get { return _lezartFeladoJegyzekCommand ?? (_lezartFeladoJegyzekCommand = new RelayCommand(OnLezartFeladoJegyzekSelected)); }
        }

        public ICommand NemzetkoziLezartFeladoJegyzekCommand
        {
            get { return _nemzetkoziLezartFeladoJegyzekCommand ?? (_nemzetkoziLezartFeladoJegyzekCommand = new RelayCommand(OnNemzetkoziLezartFeladoJegyzekSelected)); }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Raised by KeresesCommand; subscribers receive no data beyond the sender.
        /// </summary>
        public event EventHandler KeresesSelected;

        protected void OnKeresesSelected()
        {
            // With no subscriber the selection is dropped without effect; the three handlers below
            // use the same guard.
            if (KeresesSelected != null)
            {
                KeresesSelected(this, EventArgs.Empty);
            }
        }

        public event EventHandler NemzetkoziKeresesSelected;

        protected void OnNemzetkoziKeresesSelected()
        {
            if (NemzetkoziKeresesSelected != null)
            {
                NemzetkoziKeresesSelected(this, EventArgs.Empty);
            }
        }

        public event EventHandler LezartFeladoJegyzekSelected;

        protected void OnLezartFeladoJegyzekSelected()
        {
            if (LezartFeladoJegyzekSelected != null)
            {
                LezartFeladoJegyzekSelected(this, EventArgs.Empty);
            }
        }

        public event EventHandler NemzetkoziLezartFeladoJegyzekSelected;

        protected void OnNemzetkoziLezartFeladoJegyzekSelected()
        {
            if (NemzetkoziLezartFeladoJegyzekSelected != null)
            {
                NemzetkoziLezartFeladoJegyzekSelected(this, EventArgs.Empty);
            }
        }

        #endregion Methods
    }
}
