using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Egy partner importot lehetővé tevő partner azon tulajdonságait módosító metódússal rendelkező interfész,
    /// melyek import módú szerkesztést tesznek lehetővé.
    /// </summary>
    public interface ImportalandoTetelModositas
    {
        /// <summary>
        /// Végrehajtja az adott partner azon tulajdonságainak a módosítását, melyek import módban módosíthatóak.
        /// </summary>
        /// <param name="eredetiPartner">Az eredeti partner.
        /// A változások erre a példányra kerülnek rá alkalmazásra.
        /// </param>
        /// <returns>Visszaadja, hogy mit tett: törölte, vagy módosította, vagy egyiket sem</returns>
        ImportalandoTetelModositasValtozas ValtozasokAtvezetese(PartnerEntity eredetiPartner);
    }
}
