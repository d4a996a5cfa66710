/*
 * Declares a request-handler delegate for NemzetkoziKuldemenyWizardRequestArgs and two wizard
 * enums.
 */
namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard
{
    public delegate void NemzetkoziKuldemenyVarazsloRequestHandler(object sender, NemzetkoziKuldemenyWizardModel.NemzetkoziKuldemenyWizardRequestArgs args);


    /// <summary>
    /// Members take values zero to five in order, so Uj is the default.
    /// </summary>
    public enum KuldemenyWizardMode { Uj, Modositas, PlusInverz, Javitas, TovabbiCsomag, TovabbiCsereCsomag };

    public enum SzallitmanyKepzes { ElozohozAdd, UjatKezd};
}
