/*
 * Code-behind of the international address step view, whose constructor only loads the
 * XAML-defined content.
 */
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard.View
{
    /// <summary>
    /// Interaction logic for NemzetkoziCimadatWizardStepView.xaml
    /// </summary>
    public partial class NemzetkoziCimadatWizardStepView : UserControl
    {
        public NemzetkoziCimadatWizardStepView()
        {
            InitializeComponent();
        }
    }
}
