/*
 * Code-behind for the error report view, whose constructor only loads the XAML-defined content
 * through InitializeComponent.
 */
using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucHibajelzesView.xaml
    /// </summary>
    public partial class ucHibajelzesView : UserControl
    {
        public ucHibajelzesView()
        {
            InitializeComponent();
        }
    }
}
