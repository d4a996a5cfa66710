namespace Cimiratkitolto.Logic.UgyfelFajl
{
    /// <summary>
    /// The types of customer files. Ismeretlen covers any file that matches none of the known
    /// types. In the file name formats, vvvv is the year, hh the month, nn the day and ss a
    /// sequence number. The IranyitoszamTorzs name uses only two year digits.
    /// </summary>
    public enum UgyfelFajlTipus
    {
        /// <summary>
        /// Ügyféli irányítószám és szervezetkód állomány.
        /// Transzfer bemenet fájltípus név: IRASVEDETT_ADAT
        /// Fájlnév formátum: Iranyitoszam_ES_Cimadat_Jegyzek_vvvv_hh_nn_ss.CSD 
        /// A fájlok formátuma: CSD, a mezők közt ; karakter, a sorok végét CR-LF karakterek jelölik.
        /// </summary>
        IrasvedettAdat,

        /// <summary>
        /// Ügyféli Irányítószám állomány. 
        /// Transzfer bemenet fájltípus név: IRANYITOSZAM_TORZS
        /// Fájlnév formátum: Iranyitoszam_Torzs_vv_hh_nn_ss.CSD 
        /// A fájlok formátuma: CSD, a mezők közt ; karakter, a sorok végét CR-LF karakterek jelölik.
        /// </summary>
        IranyitoszamTorzs,

        /// <summary>
        /// Ügyféli CímadatTörzs állomány.
        /// Transzfer bemenet fájltípus név: CIMADATTORZS
        /// Fájlnév formátum: CimadatTorzs_vvvv_hh_nn_ss.CSD 
        /// A fájlok formátuma: CSD, a mezők közt ; karakter, a sorok végét
        /// CR-LF karakterek jelölik.
        /// </summary>
        CimadatTorzs,

        /// <summary>
        /// Ismeretlen fájltípus.
        /// </summary>
        Ismeretlen
    }
}
