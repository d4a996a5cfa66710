/*
 * Code-behind for the settings menu user control; the constructor only builds the XAML-defined
 * content and adds no other logic.
 */
using System.Windows.Controls;
using Cimiratkitolto.Gui.ViewModel.Beallitasok;

namespace Cimiratkitolto.Gui.View.Beallitasok
{
    /// <summary>
    /// Interaction logic for BeallitasokMenu.xaml
    /// </summary>
    public partial class BeallitasokMenu : UserControl
    {
        public BeallitasokMenu()
        {
            InitializeComponent();
        }
    }
}
