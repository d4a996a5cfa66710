/*
 * Shows a password-change window whose view model is taken from its DataContext. The constructor
 * hands the view model the user entity and a close callback. The two password boxes then push
 * their text into the view model on every change.
 */
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui
{
    /// <summary>
    /// Interaction logic for ChangePasswordDialog.xaml
    /// </summary>
    public partial class ChangePasswordDialog : RadWindow
    {
        private ChangePasswordDialogModel _model
        {
            get
            {
                // Yields null when the DataContext is not a ChangePasswordDialogModel, so the
                // constructor's assignments would then throw.
                return DataContext as ChangePasswordDialogModel;
            }
        }

        public ChangePasswordDialog(FelhasznaloEntity pFelhasznalo)
        {
            InitializeComponent();
            _model.Felhasznalo = pFelhasznalo;
            // Lets the view model close this window through the delegate, without holding a
            // reference to it.
            _model.CloseSignal = () =>
            {
                Close();
            };
            pwdText.Focus();
        }

        // PasswordBox.Password can't be bound, so both boxes hand their text to the view model here.
        private void pwdText_PasswordChanged(object sender, RoutedEventArgs e)
        {
            _model.Password = pwdText.Password;
        }

        private void pwdConfirm_PasswordChanged(object sender, RoutedEventArgs e)
        {
            _model.PasswordConfirm = pwdConfirm.Password;
        }
    }
}
