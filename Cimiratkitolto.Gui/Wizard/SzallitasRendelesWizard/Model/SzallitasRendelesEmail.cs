/*
 * Plain holder for the sender, recipients, copy list and subject of a delivery-order e-mail.
 */
namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    public class SzallitasRendelesEmail
    {
        public string Felado { get; set; }
        public string Email { get; set; }
        public string Masolat { get; set; }
        public string Targy { get; set; }
    }
}
