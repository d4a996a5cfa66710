/*
 * Telerik window code-behind that only loads its XAML layout and has no logic.
 */
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for wAktivaciosKodBeszerzesValaszto.xaml
    /// </summary>
    public partial class wAktivaciosKodBeszerzesValaszto : RadWindow
    {
        public wAktivaciosKodBeszerzesValaszto()
        {
            InitializeComponent();
        }
    }
}
