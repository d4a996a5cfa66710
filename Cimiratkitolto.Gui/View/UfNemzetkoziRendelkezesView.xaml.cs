/*
 * A user control whose code-behind does nothing beyond loading its XAML layout.
 */
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
	/// <summary>
	/// Interaction logic for UfNemzetkoziRendelkezesView.xaml
	/// </summary>
	public partial class UfNemzetkoziRendelkezesView : UserControl
	{
		#region Constructor

		public UfNemzetkoziRendelkezesView()
		{
			InitializeComponent();
		}

		#endregion
	}
}
