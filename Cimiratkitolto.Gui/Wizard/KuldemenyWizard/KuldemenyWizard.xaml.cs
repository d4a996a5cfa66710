/*
 * Code-behind for the KuldemenyWizard XAML view; the constructor only loads the markup through
 * InitializeComponent.
 */
using Cimiratkitolto.Gui.Wizard.WizardControl;
using Cimiratkitolto.Logic.Common;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard
{
    public partial class KuldemenyWizard
    {
        public KuldemenyWizard()
        {
            InitializeComponent();
        }
    }
}
