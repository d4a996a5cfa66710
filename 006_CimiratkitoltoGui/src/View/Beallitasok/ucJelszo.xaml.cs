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
    }
}
