/*
 * Declares Allapot with ten states and DialogWindowType with five dialog kinds; neither enum gives
 * explicit values, so members are numbered from zero in declaration order.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Logic;

namespace Cimiratkitolto.Gui.ViewModel
{
    public enum Allapot
    {
        Bongeszes,
        UjPartnerRogzites,
        Modositas,
        PartnerTorles,
        UjCimadatRogzites,
        CimadatTorles,
        ExportImport,
        ImportalandoPartnerekBongeszese,
        ImportalandoPartnerekEllenorzese,
        PartnerImportPartnerAdatModositas
    }

    public enum DialogWindowType
    {
        Alert,
        Prompt,
        Confirm,
        Hibajelzes,
        Information
    }
}
