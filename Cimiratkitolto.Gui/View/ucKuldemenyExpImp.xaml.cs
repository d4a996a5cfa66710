using Cimiratkitolto.Gui.ViewModel;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucKuldemenyExpImp.xaml
    /// </summary>
	public partial class ucKuldemenyExpImp : UserControl
	{
        /// <summary>
        /// Export/import view with no code-behind logic.
        /// </summary>
        public ucKuldemenyExpImp()
		{
			InitializeComponent();
		}
    }
}
