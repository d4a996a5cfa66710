using System;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Windows;
using MvvmValidation;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// Base of the view models: property change notification, the validation rules (Validator), the
    /// designer check, and BeforeShow when the main window maximizes the tile named TargetTileName.
    /// </summary>
    public abstract class ViewModelBase : INotifyPropertyChanged, IDisposable
    {
        protected ViewModelBase()
            : this(false)
        {
        }

        /// <summary>
        /// designMode true (MenuViewModelBase: the tiles' view models, which MainWindow.xaml makes and
        /// so the designer makes too): in the designer the view model leaves the App alone. It does not
        /// make DesignMode true; DesignMode asks the designer.
        /// </summary>
        protected ViewModelBase(bool designMode)
        {
            Validator = new ValidationHelper();
            if (!(designMode && DesignMode) && App.Current != null)
            {
                App.Current.TileMaximized += App_TileMaximized;
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected ValidationHelper Validator { get; private set; }

        protected bool DesignMode
        {
            get { return DesignerProperties.GetIsInDesignMode(new DependencyObject()); }
        }

        /// <summary>
        /// The name of the main window's tile that shows this view model; null: none.
        /// </summary>
        public virtual string TargetTileName
        {
            get { return null; }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing && App.Current != null)
            {
                App.Current.TileMaximized -= App_TileMaximized;
            }
        }

        /// <summary>
        /// Runs each time the tile named TargetTileName is maximized.
        /// </summary>
        protected virtual void BeforeShow()
        {
        }

        private void App_TileMaximized(object sender, App.TileMaximizedEventArgs e)
        {
            if (TargetTileName != null && e.Key == TargetTileName)
            {
                BeforeShow();
            }
        }

        public void OnPropertyChanged(string propertyName)
        {
            var handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        protected void OnPropertyChanged<T>(Expression<Func<T>> property)
        {
            var member = property.Body as MemberExpression;
            OnPropertyChanged(member != null ? member.Member.Name : null);
        }
    }

    /// <summary>
    /// A view model over one business object, which it gets when it is made.
    /// </summary>
    public abstract class ViewModelBase<T> : ViewModelBase
    {
        protected ViewModelBase(T businessObject)
            : base(false)
        {
            BusinessObject = businessObject;
        }

        public T BusinessObject { get; private set; }
    }
}
