/*
 * Attaches a bool Close property to any element; changing it to true closes the element itself if
 * it is a Window, or else its hosting window. Setting it to false does nothing, and so does
 * setting true again, since an unchanged value raises no change callback.
 */
using System.Windows;

namespace Cimiratkitolto.Gui
{
    public static class WindowCloseBehaviour
    {
        #region BadCode

        public static void SetClose(DependencyObject target, bool value)
        {
                target.SetValue(CloseProperty, value);
        }
        
        private static void OnClose(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
                if (e.NewValue is bool && (bool)e.NewValue)
                {
                    Window window = GetWindow(sender);
                    if (window != null) {
                        window.Close();
                    }
                }
        }

        private static Window GetWindow(DependencyObject sender)
        {
            Window window = null;

            if (sender is Window)
                window = (Window)sender;

            // Window.GetWindow returns null for an element that is not in a window, and OnClose
            // then skips closing.
            return window ?? Window.GetWindow(sender);
        }


        #endregion

        public static readonly DependencyProperty CloseProperty =
        DependencyProperty.RegisterAttached("Close", typeof(bool), typeof(WindowCloseBehaviour),
    new UIPropertyMetadata(false, OnClose));
    }
}
