/*
 * Declares AkcioStatusz, whose members count up from Nincs = 0, and CsoportosKijelolesMode, whose
 * six members have explicit values 0 to 5 so their numbers stay fixed even if members are
 * reordered.
 */
using System.Windows;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Services.DialogService; 

namespace Cimiratkitolto.Gui.ViewModel.JegyzekNyitas
{
    public enum AkcioStatusz
    {
        Nincs = 0,
        MegallapodasSzerint,
        Elorejelzes,
        ElorejelzesEsMegrendeles
    }
}

namespace Cimiratkitolto.Gui.ViewModel
{
    internal enum CsoportosKijelolesMode
    {
        Aktualistol = 0,
        Aktualisig = 1,
        SorszamTartomany = 2,
        Osszes = 3,
        Semelyik = 4,
        Egyedi = 5
    }
}
