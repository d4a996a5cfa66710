/*
 * Wraps a newly created ucNemzetkoziPartnerekViewModel and re-raises its Vissza event as its own,
 * so a host only has to listen to the wrapper. Dispose detaches the handler and drops the inner
 * view model before the base disposal runs.
 */
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.ViewModel.Nemzetkozi;
using System;

namespace Cimiratkitolto.Gui.ViewModel
{
    class NemzetkoziPartnerekWrapperViewModel : ViewModelBase
    {
        public NemzetkoziPartnerekWrapperViewModel()
            : base(false)
        {
            PartnerekViewModel = new ucNemzetkoziPartnerekViewModel();
            // This handler is removed in Dispose. While it is attached, the inner view model holds
            // a reference back to this wrapper.
            PartnerekViewModel.Vissza += PartnerekViewModel_Vissza;
        }

        void PartnerekViewModel_Vissza(object sender, EventArgs e)
        {
            if (Vissza != null)
            {
                // The inner view model's sender is passed on unchanged, so listeners receive it
                // rather than the wrapper.
                Vissza.Invoke(sender, e);
            }
        }

        public event EventHandler Vissza;

        public ucNemzetkoziPartnerekViewModel PartnerekViewModel { get; private set; }

        protected override void Dispose(bool disposing)
        {
            PartnerekViewModel.Vissza -= PartnerekViewModel_Vissza;
            PartnerekViewModel = null;

            base.Dispose(disposing);
        }
    }
}
