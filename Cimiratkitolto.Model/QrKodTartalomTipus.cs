/*
 * Four explicitly numbered options; Csomagazonosito, zero, is the unset-field default.
 */
namespace Cimiratkitolto.Model
{
    public enum QrKodTartalomTipus
    {
        Csomagazonosito = 0,
        Ugyfeladat1 = 1,
        Ugyfeladat2 = 2,
        SzabadSzoveg = 3
    }
}
