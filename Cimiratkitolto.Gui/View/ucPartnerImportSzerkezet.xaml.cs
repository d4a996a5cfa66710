/*
 * Code-behind for a view with no logic of its own; the constructor only loads the XAML-defined
 * content.
 */
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucPartnerImportSzerkezet.xaml
    /// </summary>
    public partial class ucPartnerImportSzerkezet : UserControl
    {
        public ucPartnerImportSzerkezet()
        {
            InitializeComponent();
        }
    }
}
