/*
 * Ten explicitly numbered kinds, zero through nine; Ugyfeladat, zero, is the unset-field default.
 */
namespace Cimiratkitolto.Model {
    public enum TorzsadatVerzioTipus {
        Ugyfeladat = 0,
        Megallapodas = 1,
        AlapszolgDij = 2,
        KulonszolgDij = 3,
        SzorzosDij = 4,
        LepcsosDij = 5,
        SzolgFelt = 6,
        SzolgParam = 7,
        AfaKulcs = 8,
        Ragszam = 9
    }
}
