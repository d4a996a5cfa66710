/*
 * Five explicitly numbered kinds; Ures, zero, is any unset field's default.
 */
namespace Cimiratkitolto.Model {
    public enum EtikettTipus {
        Ures = 0,
        Kuldemenyazonosito = 1,
        SzabadSzoveg = 2,
        KiseroDokumentumAzonosito = 3,
        QrKod = 4
    }
}
