/*
 * Code-behind for CimadatWizardStepView whose constructor only loads its XAML through
 * InitializeComponent, adding no other code.
 */
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard.View
{
    /// <summary>
    /// Interaction logic for CimadatWizardStepView.xaml
    /// </summary>
    public partial class CimadatWizardStepView : UserControl
    {
        public CimadatWizardStepView()
        {
            InitializeComponent();
		}
	}
}
