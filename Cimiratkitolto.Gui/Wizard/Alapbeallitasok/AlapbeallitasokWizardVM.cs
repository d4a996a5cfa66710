/*
 * Binds the generic wizard view model to AlapbeallitasokWizardModel as its business object and
 * adds no behaviour of its own.
 */
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;

namespace Cimiratkitolto.Gui.Wizard.Alapbeallitasok
{
    internal class AlapbeallitasokWizardVM : WizardViewModel<AlapbeallitasokWizardModel>
    {
        public AlapbeallitasokWizardVM()
            : base()
        {
        }
    }
}
