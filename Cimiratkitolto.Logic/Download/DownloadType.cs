namespace Cimiratkitolto.Logic.Download
{
    /// <summary>
    /// A törzslekérdezés típusát tartalmazó enumerálás.
    /// </summary>
    public enum DownloadType
    {
        /// <summary>
        /// A program összes frissítése - az első installálás vagy 'Az összesre vonatkozó módositás igénylés' esetén.
        /// </summary>
        SoftwareUpdate,

        /// <summary>
        /// A 'Cimadatok' törzs lekérdezés.
        /// </summary>
        GlobalCimadatok,

        /// <summary>
        /// Az 'Irányítószámok' törzs lekérdezés.
        /// </summary>
        GlobalIranyitoszamok,

        /// <summary>
        /// A 'Jelleg' törzs lekérdezés.
        /// </summary>
        GlobalJellegek,

        /// <summary>
        /// A 'Közterületek' törzs lekérdezés.
        /// </summary>
        GlobalKozteruletek,

        /// <summary>
        /// A 'Körzetszámok' törzs lekérdezés.
        /// </summary>
        GlobalKorzetszamok,

        /// <summary>
        /// A partnerhez tartozó helyi törzs lekérdezés.
        /// </summary>
        LocalTorzs,

        /// <summary>
        /// Az utolsó teljes törzs. Ez a törzs valósida mindegyik törzs.
        /// </summary>
        Full,

        /// <summary>
        /// Az idoablakok törzs lekérdezés
        /// </summary>
        GlobalIdoablakok,

        /// <summary>
        /// Az hulladekok törzs lekérdezés
        /// </summary>
        GlobalHulladekok,

        /// <summary>
        /// Az orszagok törzs lekérdezés
        /// </summary>
        GlobalOrszagok,

        /// <summary>
        /// Az valuták törzs lekérdezés
        /// </summary>
        GlobalValutak,

        /// <summary>
        /// Az választások törzs lekérdezés
        /// </summary>
        GlobalValasztasok
    }
}
