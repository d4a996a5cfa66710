/*
 * Code-behind that only loads the XAML layout, with no event handlers or state.
 */
using System.Windows;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucUfSzolgMegkeresesView.xaml
    /// </summary>
    public partial class ucUfSzolgMegkeresesView : UserControl
    {
        public ucUfSzolgMegkeresesView()
        {
            InitializeComponent();
        }
    }
}
