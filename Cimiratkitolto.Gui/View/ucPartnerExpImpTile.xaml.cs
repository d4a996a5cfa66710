using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucPartnerExpImpTile.xaml
    /// </summary>
    public partial class ucPartnerExpImpTile : UserControl
    {
        /// <summary>
        /// Only loads the XAML; there is no logic in code-behind.
        /// </summary>
        public ucPartnerExpImpTile()
        {
            InitializeComponent();
        }
    }
}
