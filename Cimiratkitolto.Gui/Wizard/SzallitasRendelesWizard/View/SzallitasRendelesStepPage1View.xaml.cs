/*
 * Code-behind for the first wizard step's view; it only loads the XAML.
 */
using System.Windows;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.View
{
	public partial class SzallitasRendelesStepPage1View: UserControl
	{
		public SzallitasRendelesStepPage1View()
		{
			InitializeComponent();
		}

		
	}
}
