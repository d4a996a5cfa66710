/*
 * Settings user control code-behind; the constructor loads the layout from XAML and adds no other
 * behaviour of its own.
 */
using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Gui.Controls;

namespace Cimiratkitolto.Gui.View.Beallitasok
{
    /// <summary>
    /// Interaction logic for ucFigyUz.xaml
    /// </summary>
    public partial class ucFigyUz : UserControl
    {
        public ucFigyUz()
        {
            InitializeComponent();
        }
    }
}
