using System.Windows;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
	/// <summary>
	/// Interaction logic for ucHibauzenetView.xaml
	/// </summary>
	public partial class ucHibauzenetView : UserControl
	{
		/// <summary>
		/// Error message view; all content comes from XAML.
		/// </summary>
		public ucHibauzenetView()
		{
			InitializeComponent();
		}
	}
}
