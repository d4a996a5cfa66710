/*
 * Adapts one SzallitasRendeles to the wizard framework through IWizardBusinessObject. It forwards
 * list setup, mode selection and closing to that object. It raises UpdateRequired after a mode
 * change so listeners can reread the flags. Cancel, Dispose and Finish do nothing.
 */
using Cimiratkitolto.Gui.Wizard.WizardControl;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Model;
using System;

namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    public class SzallitasRendelesWizardModel : IWizardBusinessObject
    {
        /// <summary>
        /// A public field created once in the constructor; every forwarded call works on this
        /// instance.
        /// </summary>
        public SzallitasRendeles SzallitasRendeles;

        public SzallitasRendelesWizardModel()
        {
            SzallitasRendeles = new SzallitasRendeles();
        }

        public void Cancel()
        {
        }

        public void Dispose()
        {
        }

        public void Finish()
        {
        }

        public void FeladojegyzekAdatainakBeallitasa(Feladojegyzek jegyzek, FelhasznaloEntity aktualisFelhasznalo)
        {
            SzallitasRendeles.FeladojegyzekAdatainakBeallitasa(jegyzek, aktualisFelhasznalo);
        }
        public void SetMuvelet(GlobalStatic.SzallitasRendelesMuvelet muvelet, int akcio)
        {
            SzallitasRendeles.SetMuvelet(muvelet,akcio);
            // Raised after SetMuvelet so subscribers see the new visibility flags and addresses.
            this.OnUpdateRequired();
        }

        public Exception Lezar()
        {
            return SzallitasRendeles.Lezar();
        }

        protected void OnUpdateRequired()
        {
            // With no subscriber the event is null and nothing happens.
            UpdateRequired?.Invoke(this, EventArgs.Empty);
        }
        public event EventHandler UpdateRequired;
    }
}
