namespace Cimiratkitolto.Logic.Nemzetkozi
{
    /// <summary>
    /// A partner módosításához késősbb szükségese lehet,
    /// hogy a hívó oldalnak azzal tisztában legyen, hogy a végeredményben egy "frissítés" esemény történt,
    /// vagy egy "törlés" esemény.
    /// </summary>
    public enum ImportalandoTetelModositasValtozas
    {
        /// <summary>
        /// A törlés megtörtént sikeresen.
        /// </summary>
        TOROLVE,

        /// <summary>
        /// A módosítás megtörtént sikeresen.
        /// </summary>
        MODOSULT,

        /// <summary>
        /// Nem történt módosítás a hívás során.
        /// </summary>
        NEM_MODOSULT
    }
}
