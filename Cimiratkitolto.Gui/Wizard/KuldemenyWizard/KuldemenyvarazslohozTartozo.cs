/*
 * Declares the enums Akcio and KuldDijTipusa, whose members are numbered from zero in declaration
 * order, and a delegate for handlers taking a sender and
 * KuldemenyWizardModel.KuldemenyWizardRequestArgs.
 */
using System.Windows;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Telerik.Windows.Controls;
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Gui.ViewModel;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard
{
    public enum Akcio
    {
        Nincs,
        UjRogzites,
        TovabbiCsomag,
        Inverz,
        TovabbiCsereCsomag,
    }

    public enum KuldDijTipusa
    {
        Normal,
        Kisero,
        Vezer,
        Postaszolgalati,
        Inverz
    };

    public delegate void KuldemenyVarazsloRequestHandler(object sender, KuldemenyWizardModel.KuldemenyWizardRequestArgs args);
}
