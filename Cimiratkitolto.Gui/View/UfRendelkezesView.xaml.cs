/*
 * Code-behind that only loads the XAML layout and adds no behaviour of its own.
 */
using System.Windows;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for UfRendelkezesView.xaml
    /// </summary>
    public partial class UfRendelkezesView : UserControl
    {
        public UfRendelkezesView()
        {
            InitializeComponent();
        }
    }
}
