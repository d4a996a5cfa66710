/*
 * An archiving view whose password box forwards each edit to the ucArchivalasViewModel and then
 * shows the model's verdict: an invalid password gets a 2-pixel red border and a localized error
 * tooltip, a valid one a black zero-width border and no tooltip.
 */
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic.Common;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Telerik.Windows.Controls.Navigation;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucArchivalasView.xaml
    /// </summary>
	public partial class ucArchivalasView : UserControl
	{
        private ucArchivalasViewModel Model
        {
            get { return DataContext as ucArchivalasViewModel; }
        }

        public ucArchivalasView()
		{
			InitializeComponent();
		}

        private void PasswordBox_PasswordChanged(object sender, RoutedEventArgs e)
        {
            if (e.Source is PasswordBox pwdBox)
            {
                Model.SetPassword(pwdBox.Password);
            }
            // The check runs even when the event source is not a PasswordBox, and in that case it
            // shows the result for the password the model already holds.
            if (!Model.IsJelszoValid)
            {
                pwd.BorderBrush = new SolidColorBrush(Colors.Red);
                pwd.BorderThickness = new Thickness(2,2,2,2);
                ToolTip tltip = new ToolTip();
                tltip.DataContext = pwd;
                tltip.Content = Lokalizacio.Instance.GetUIString("HIBAS_JELSZO");
                pwd.ToolTip = tltip;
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
