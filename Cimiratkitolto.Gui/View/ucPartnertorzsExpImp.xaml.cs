/*
 * Code-behind whose constructor only loads the XAML-defined content; no other behaviour is defined
 * here.
 */
using System.Windows;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucPartnertorzsExpImp.xaml
    /// </summary>
    public partial class ucPartnertorzsExpImp : UserControl
    {
        public ucPartnertorzsExpImp()
        {
            InitializeComponent();
        }
    }
}
