/*
 * Adapts a NemzetkoziSzallitasRendeles to the wizard framework through IWizardBusinessObject. Each
 * method forwards to the wrapped object. Only SetMuvelet also raises UpdateRequired, so that
 * subscribers refresh. Cancel, Dispose and Finish do nothing.
 */
using System;

using Cimiratkitolto.Gui.Wizard.WizardControl;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    public class NemzetkoziSzallitasRendelesWizardModel : IWizardBusinessObject
    {
        /// <summary>
        /// Public field created in the constructor, so it is not null unless someone reassigns it.
        /// </summary>
        public NemzetkoziSzallitasRendeles SzallitasRendeles;

        public NemzetkoziSzallitasRendelesWizardModel()
        {
            SzallitasRendeles = new NemzetkoziSzallitasRendeles();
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

        public event EventHandler UpdateRequired;

        public void FeladojegyzekAdatainakBeallitasa(Logic.NemzetkoziFeladojegyzek jegyzek, Cimiratkitolto.Model.FelhasznaloEntity aktualisFelhasznalo)
        {
            SzallitasRendeles.FeladojegyzekAdatainakBeallitasa(jegyzek, aktualisFelhasznalo);
        }

        public void SetMuvelet(GlobalStatic.SzallitasRendelesMuvelet muvelet, int akcio)
        {
            SzallitasRendeles.SetMuvelet(muvelet, akcio);
            // Raised after the change so handlers see the new operation.
            OnUpdateRequired();
        }

        public Exception Lezar()
        {
            // Passes through the Exception value from the wrapped Lezar rather than throwing it.
            return SzallitasRendeles.Lezar();
        }

        protected void OnUpdateRequired()
        {
            // Skips raising when nothing is subscribed.
            if (UpdateRequired != null)
            {
                UpdateRequired(this, EventArgs.Empty);
            }
        }
    }
}
