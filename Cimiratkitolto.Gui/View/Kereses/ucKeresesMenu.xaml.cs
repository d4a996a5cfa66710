/*
 * Code-behind for the search menu user control; the constructor only builds its XAML content and
 * adds nothing more.
 */
using System.Windows.Controls;
using System.Windows;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View.Kereses
{
    /// <summary>
    /// Interaction logic for ucKeresesMenu.xaml
    /// </summary>
    public partial class ucKeresesMenu : UserControl
    {
        public ucKeresesMenu()
        {
            InitializeComponent();
        }
    }
}
