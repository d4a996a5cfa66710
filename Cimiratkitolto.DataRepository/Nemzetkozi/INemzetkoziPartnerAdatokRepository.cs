/*
 * International twin of IPartnerAdatokRepository, with NemzetkoziPartnerEntity and
 * NemzetkoziCimekEntity in place of the domestic types. It covers adding and saving a partner with
 * an address, checking for changes, updates, deletions, lookups by code, id or contact details,
 * text searches, and a bulk import from NemzetkoziPartnerImportItemPOCO items.
 */
using Cimiratkitolto.Model.Nemzetkozi;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.DataRepository.Nemzetkozi
{
    public interface INemzetkoziPartnerAdatokRepository
    {
        void AddCimadat(NemzetkoziCimekEntity Cim);
        void SavePartnerEsCimadat(NemzetkoziPartnerEntity NemzetkoziPartner, NemzetkoziCimekEntity Cim, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate);
        /// <summary>
        /// Gives its answers only through the three out flags; the Ugyfeladat and CimadatMegjegyzes
        /// bools are inputs, in the same order as in SavePartnerEsCimadat.
        /// </summary>
        void ModositottPartnerVagyCimadat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity, NemzetkoziCimekEntity nemzetkoziCimekEntity,
                    out bool PartnerEntityModositva, out bool CimekEntityModositva, bool Ugyfeladat1Update, bool Ugyfeladat2Update,
                    bool CimadatMegjegyzesUpdate, out bool CanSaveAsNewPartner);
        void UpdatePartnerEsCimadat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity, NemzetkoziCimekEntity nemzetkoziCimekEntity,
                    bool Ugyfeladat1Update, bool Ugyfeladat2Update);
        IList<NemzetkoziCimekEntity> Cimadatok();
        void DeleteCimekEntites(List<NemzetkoziCimekEntity> CimekEntities);
        void DeleteCimekNelkuliPartnerEntites();
        void DeletePartner(NemzetkoziPartnerEntity NemzetkoziPartner);
        NemzetkoziCimekEntity GetCim(long CimId);
        IList<NemzetkoziCimekEntity> GetCimek(long PartnerId, string KezbesitesModja);

        NemzetkoziPartnerEntity GetPartner_By_PartnerKod(string Partnerkod);


        NemzetkoziPartnerEntity GetPartner_By_Nev_Email_Telefon_PartnerKod(string Nev, string Email, string Telefonszam, string PartnerKod);

        NemzetkoziPartnerEntity GetPartner_By_Id(long pId);

        IList<NemzetkoziCimekEntity> SearchCimek(string QueryString);
        IList<NemzetkoziCimekEntity> GetAllCim();
        IList<NemzetkoziCimekEntity> SearchCimekByPartnerKodContains(string QueryString);
        IList<NemzetkoziPartnerEntity> SearchPartnerek_By_PartnerKod(string Partnerkod);
        void UpdateCim(NemzetkoziCimekEntity Cim);
        void UpdatePartner(NemzetkoziPartnerEntity NemzetkoziPartner);
        void ImportPartnerekEsCimek(List<NemzetkoziPartnerImportItemPOCO> importPartnerTetelek);

        /// <summary>
        /// Returns IQueryable rather than a list, so filters that callers add run only when the
        /// query is enumerated.
        /// </summary>
        IQueryable<NemzetkoziCimekEntity> Cimadatok2();
        /// <summary>
        /// Returns a long address id for the given entity, the reverse of GetCim, which goes from
        /// id to entity.
        /// </summary>
        long GetLetezoCimId(NemzetkoziCimekEntity nemzetkoziCimekEntity);
        void DeleteAllUgyfeladat();
    }
}
