/*
 * Sends each edit of the password box to the view model, then restyles the box from the model's
 * validity flag. When the password is invalid, the box gets a red 2-pixel border and a localized
 * tooltip. Otherwise it gets a black brush, zero thickness and no tooltip.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Gui.ViewModel.Beallitasok;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Cimiratkitolto.Gui.View.Beallitasok
{
    /// <summary>
    /// Interaction logic for ucAdatbazisTorles.xaml
    /// </summary>
    public partial class ucAdatbazisTorles : UserControl
    {
        public ucAdatbazisTorles()
        {
            InitializeComponent();
        }        

        /// <summary>
        /// This is null when the DataContext is not this view model type, so the handler below
        /// requires the DataContext to be set first.
        /// </summary>
        private ucAdatbazisTorlesViewModel Model
        {
            get
            {
                return this.DataContext as ucAdatbazisTorlesViewModel;
            }
        }
        private void PasswordBox_PasswordChanged(object sender, RoutedEventArgs e)
        {
            // The password is sent before the check below, so IsJelszoValid is read only after the
            // model has the current text.
            Model.SetPassword((e.Source as PasswordBox).Password);
            if (!Model.IsJelszoValid)
            {
                pwd.BorderBrush = new SolidColorBrush(Colors.Red);
                pwd.BorderThickness = new Thickness(2, 2, 2, 2);
                System.Windows.Controls.ToolTip tp = new System.Windows.Controls.ToolTip();
                tp.DataContext = pwd;
                tp.Content = Lokalizacio.Instance.GetUIString("HIBAS_JELSZO");
                pwd.ToolTip = tp;
            }
            else
            {
                pwd.BorderBrush = new SolidColorBrush(Colors.Black);
                pwd.BorderThickness = new Thickness(0, 0, 0, 0);
                pwd.ToolTip = null;
            }
        }
    }
}
