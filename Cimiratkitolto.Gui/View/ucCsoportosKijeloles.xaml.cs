using System.Windows;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
	/// <summary>
	/// Interaction logic for ucCsoportosKijeloles.xaml
	/// </summary>
	public partial class ucCsoportosKijeloles : UserControl
	{
		/// <summary>
		/// Bulk selection view with no code-behind logic.
		/// </summary>
		public ucCsoportosKijeloles()
		{
			InitializeComponent();
		}
	}
}
