/*
 * Holds one child view model as CurrentView and notifies only when a different instance is
 * assigned, so bound content can switch views.
 */
namespace Cimiratkitolto.Gui.ViewModel
{
    internal class MenuViewModelBase : ViewModelBase
    {
        private ViewModelBase _currentView;

        public MenuViewModelBase()
            : base(true)
        {
        }

        public ViewModelBase CurrentView
        {
            get { return _currentView; }
            set
            {
                if (_currentView != value)
                {
                    _currentView = value;
                    OnPropertyChanged("CurrentView");
                }
            }
        }
    }
}
