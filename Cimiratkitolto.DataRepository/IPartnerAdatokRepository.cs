/*
 * Storage for PartnerEntity records and their CimekEntity addresses: add, save, update, delete,
 * search and bulk import from PartnerImportItemPOCO items. A partner can be found by code, by id,
 * or by name, email, phone and code together, and addresses by partner id and delivery mode.
 */
using Cimiratkitolto.Model;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.DataRepository
{
    public interface IPartnerAdatokRepository
    {
        void AddCimadat(CimekEntity Cim);
        void SavePartnerEsCimadat(PartnerEntity Partner, CimekEntity Cim, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate);
        /// <summary>
        /// Gives its answers only through three out flags, for partner, address and new-partner
        /// saving; its three bool inputs match those of SavePartnerEsCimadat.
        /// </summary>
        void ModositottPartnerVagyCimadat(PartnerEntity PartnerEntity, CimekEntity CimekEntity, out bool PartnerEntityModositva, out bool CimekEntityModositva, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate, out bool CanSaveAsNewPartner);
        void UpdatePartnerEsCimadat(PartnerEntity PartnerEntity, CimekEntity CimekEntity, bool Ugyfeladat1Update, bool Ugyfeladat2Update);
        IList<CimekEntity> Cimadatok();
        void DeleteCimekEntites(List<CimekEntity> CimekEntities);
        void DeleteCimekNelkuliPartnerEntites();
        void DeletePartner(PartnerEntity Partner);
        CimekEntity GetCim(long CimId);
        IList<CimekEntity> GetCimek(long PartnerId, string KezbesitesModja);
        PartnerEntity GetPartner_By_PartnerKod(string Partnerkod);
        PartnerEntity GetPartner_By_Nev_Email_Telefon_PartnerKod(string Nev, string Email, string Telefonszam, string PartnerKod);
        PartnerEntity GetPartner_By_Id(long pId);
        IList<CimekEntity> SearchCimek(string QueryString);
        IList<CimekEntity> GetAllCim();
        IList<CimekEntity> SearchCimekByPartnerKodContains(string QueryString);
        IList<PartnerEntity> SearchPartnerek_By_PartnerKod(string Partnerkod);
        void UpdateCim(CimekEntity Cim);
        void UpdatePartner(PartnerEntity Partner);
        void ImportPartnerekEsCimek(List<PartnerImportItemPOCO> importPartnerTetelek);
        /// <summary>
        /// Unlike Cimadatok, this returns an IQueryable, so filters that callers add run only when
        /// the query is enumerated.
        /// </summary>
        IQueryable<CimekEntity> Cimadatok2();
        /// <summary>
        /// Returns a long address id for the given entity, the reverse direction of GetCim, which
        /// goes from id to entity.
        /// </summary>
        long GetLetezoCimId(CimekEntity CimekEntity);
        void DeleteAllUgyfeladat();
    }
}
