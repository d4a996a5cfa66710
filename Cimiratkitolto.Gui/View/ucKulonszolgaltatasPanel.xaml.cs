/*
 * Code-behind for the special-services panel, whose constructor only loads its XAML-defined
 * content through InitializeComponent.
 */
using System.Windows;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucKulonszolgaltatasPanel.xaml
    /// </summary>
    public partial class ucKulonszolgaltatasPanel : UserControl
    {
        public ucKulonszolgaltatasPanel()
        {
            InitializeComponent();
        }
    }
}
