/*
 * Plain bag of sender strings (Nev, Cim, Email, BeszallitoPostahely, Irsz, Felvevohely), with no
 * validation; each stays null until set.
 */
namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    public class Felado
    {
        public string Nev { get; set; }
        public string Cim { get; set; }
        public string Email { get; set; }
        public string BeszallitoPostahely { get; set; }
        public string Irsz { get; set; }
        public string Felvevohely { get; set; }
    }
}
