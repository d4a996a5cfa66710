/*
 * User control whose content and behaviour are defined in its XAML. The code only initialises its
 * components.
 */
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucNemzetkoziKuldemenyExpImp.xaml
    /// </summary>
    public partial class ucNemzetkoziKuldemenyExpImp : UserControl
    {
        public ucNemzetkoziKuldemenyExpImp()
        {
            InitializeComponent();
        }
    }
}
