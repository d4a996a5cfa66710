using Cimiratkitolto.Model.Nemzetkozi;

namespace Cimiratkitolto.Logic.Nemzetkozi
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
        /// <param name="eredetiNemzetkoziPartner">Az eredeti partner.
        /// A változások erre a példányra kerülnek rá alkalmazásra.
        /// </param>
        /// <returns>Visszaadja, hogy mit tett: törölte, vagy módosította, vagy egyiket sem</returns>
        ImportalandoTetelModositasValtozas ValtozasokAtvezetese(NemzetkoziPartnerEntity eredetiNemzetkoziPartner);
    }
}
