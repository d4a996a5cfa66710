/*
 * Event data holding a view model fixed at construction and a nullable dialog result that any
 * holder may read or assign.
 */
using System;
using Cimiratkitolto.Gui.ViewModel;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    class CustomDialogEventArgs : EventArgs
    {
        private readonly ViewModelBase _viewmodel;
        public CustomDialogEventArgs(ViewModelBase viewmodel)
        {
            _viewmodel = viewmodel;
        }

        public ViewModelBase ViewModel
        {
            get { return _viewmodel; }
        }

        public bool? DialogResult { get; set; }
    }
}
