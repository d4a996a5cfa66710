/*
 * A password prompt window that passes each edit of the password box to its view model, shows a
 * red border and an error tooltip while the model reports the password invalid, and sets
 * DialogResult from the OK or Cancel button before closing.
 */
using Cimiratkitolto.Gui.ViewModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
	public partial class PasswordDialog : RadWindow
	{
		#region Properties

		private PasswordDialogBoxViewModel Model
        {
            get { return DataContext as PasswordDialogBoxViewModel; }
		}

		#endregion

		#region Constructor

		public PasswordDialog()
		{
			InitializeComponent();
		}

		#endregion

		#region Events handler

		private void PasswordBox_PasswordChanged(object sender, RoutedEventArgs e)
		{
            // The password goes to the model first, because IsJelszoValid is read on the next line
            // and must reflect the new text.
            Model.SetPassword((e.Source as PasswordBox).Password);
            if (!Model.IsJelszoValid)
            {
                pwdBox.BorderBrush = new SolidColorBrush(Colors.Red);
                ToolTip tltip = new ToolTip();
                tltip.DataContext = pwdBox;
                tltip.Content = "Hibás jelszó!";
                pwdBox.ToolTip = tltip;
            }
            else
            {
                // Black and no tooltip undo the invalid-state styling once the password passes.
                pwdBox.BorderBrush = new SolidColorBrush(Colors.Black);
                pwdBox.ToolTip = null;
            }
        }

        private void Ok_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
            Close();
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }

        #endregion
    }
}
