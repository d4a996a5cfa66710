using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Gui.Controls;

namespace Cimiratkitolto.Gui.View.Beallitasok
{
    /// <summary>
    /// Interaction logic for ucJelszo.xaml
    /// </summary>
    public partial class ucJelszo : UserControl
    {
        /// <summary>
        /// Only builds the password settings view from XAML; the code-behind adds no logic.
        /// </summary>
        public ucJelszo()
        {
            InitializeComponent();
        }

        // PasswordBox.Password can't be bound, so each box hands its text to the view model here.
        private ViewModel.Beallitasok.ucJelszoViewModel Model
        {
            get { return DataContext as ViewModel.Beallitasok.ucJelszoViewModel; }
        }

        private void pwdRegi_PasswordChanged(object sender, RoutedEventArgs e)
        {
            Model.PwOriginal = pwdRegi.Password;
        }

        private void pwdUj1_PasswordChanged(object sender, RoutedEventArgs e)
        {
            Model.Pw1 = pwdUj1.Password;
        }

        private void pwdUj2_PasswordChanged(object sender, RoutedEventArgs e)
        {
            Model.Pw2 = pwdUj2.Password;
        }
    }
}
