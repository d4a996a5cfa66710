/*
 * Code-behind for this settings user control: the constructor just loads the XAML layout, and no
 * other code runs here.
 */
using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Gui.Controls;

namespace Cimiratkitolto.Gui.View.Beallitasok
{
    /// <summary>
    /// Interaction logic for ucCimiratNyomtatasBeallitas.xaml
    /// </summary>
    public partial class ucCimiratNyomtatasBeallitas : UserControl
    {
        public ucCimiratNyomtatasBeallitas()
        {
            InitializeComponent();
        }
    }
}
