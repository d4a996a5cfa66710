/*
 * Wraps a newly created ucPartnerekViewModel and re-raises its Vissza event as its own. Dispose
 * detaches the handler and drops the inner view model before the base disposal runs.
 */
using Cimiratkitolto.Gui.ViewModel;
using System;

namespace Cimiratkitolto.Gui.ViewModel
{
    class PartnerekWrapperViewModel : ViewModelBase
    {
        public PartnerekWrapperViewModel()
            : base(false)
        {
            PartnerekViewModel = new ucPartnerekViewModel();
            PartnerekViewModel.Vissza += PartnerekViewModel_Vissza;
        }

        void PartnerekViewModel_Vissza(object sender, EventArgs e)
        {
            if (Vissza != null)
            {
                // The sender and arguments are forwarded unchanged, so listeners see the inner
                // view model as the sender.
                Vissza.Invoke(sender, e);
            }
        }

        public event EventHandler Vissza;

        public ucPartnerekViewModel PartnerekViewModel { get; private set; }

        protected override void Dispose(bool disposing)
        {
            // The handler has to be detached before the property is set to null, because detaching
            // needs the instance.
            PartnerekViewModel.Vissza -= PartnerekViewModel_Vissza;
            PartnerekViewModel = null;

            base.Dispose(disposing);
        }
    }
}
