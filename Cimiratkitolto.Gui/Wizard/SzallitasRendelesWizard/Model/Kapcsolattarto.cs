/*
 * Plain holder for contact strings Nev, Telefon and Mobiltelefon, which stay null until assigned.
 */
namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    public class Kapcsolattarto
    {
        public string Nev { get; set; }
        public string Telefon { get; set; }
        public string Mobiltelefon { get; set; }
    }
}
