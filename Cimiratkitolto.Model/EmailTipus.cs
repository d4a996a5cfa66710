/*
 * Six explicitly numbered kinds; Szallitas_elorejelzes, zero, is the default of unset fields.
 */
namespace Cimiratkitolto.Model {
    public enum EmailTipus {
        Szallitas_elorejelzes = 0,
        Szallitas_megrendeles = 1,
        Cimirat = 2,
        EFJ = 3,
        Tajekoztato = 4,
        HibajelzesAFeladonak = 5
    }
}
