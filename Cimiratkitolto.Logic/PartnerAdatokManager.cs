/*
 * Manages partner and address records by passing each request to a partner repository taken from a
 * local-database unit of work, and committing that unit of work after updates and deletes. In
 * persistent mode one repository is created in the constructor and reused until a reset or
 * disposal; otherwise every call builds a new unit of work and stores it in _uow, so a commit
 * always follows the repository call that created the unit of work it commits. Phone numbers are
 * normalised before partner saves, and free-text addresses can be split into street name, street
 * type and house number.
 */
using System.Collections.Generic;
using Cimiratkitolto.Model;
using Cimiratkitolto.DataRepository;
using System;
using Telerik.Windows.Data;
using ClsStr1;

namespace Cimiratkitolto.Logic
{
    public class PartnerAdatokManager : IDisposable
    {
        /// <summary>
        /// Non-null only in persistent mode; while set, every repository request returns this same
        /// instance.
        /// </summary>
        private IPartnerAdatokRepository PersistentContext;
        /// <summary>
        /// The most recently created unit of work; Commit and Dispose act on it alone.
        /// </summary>
        private UnitOfWorkLocalDb _uow;

        public PartnerAdatokManager()
            : this(false)
        {
        }

        /// <summary>
        /// With persistent true the repository, and with it _uow, is created here at once.
        /// </summary>
        public PartnerAdatokManager(bool persistent)
        {
            PersistentContext = persistent ? GetPartnerAdatokRepository() : null;
        }

        public void Dispose()
        {
            if (_uow != null)
                _uow.Dispose();
        }

        private void TelefonszamJavitas(PartnerEntity partnerEntity)
        {
            // An invalid number is not kept: it is replaced by an empty string, not left
            // unformatted.
            PartnerEllenorzes.FormazottTelefonszam telefonszamFormazas = PartnerEllenorzes.TelefonszamFormazas(partnerEntity.Telefonszam);

            partnerEntity.Telefonszam = telefonszamFormazas.isValid ? telefonszamFormazas.FormazottErtek : "";
        }

        private void FaxJavitas(PartnerEntity partnerEntity)
        {
            PartnerEllenorzes.FormazottTelefonszam telefonszamFormazas = PartnerEllenorzes.TelefonszamFormazas(partnerEntity.Fax);

            partnerEntity.Fax = telefonszamFormazas.isValid ? telefonszamFormazas.FormazottErtek : "";
        }

   


        /// <summary>
        /// cím darabolása a címből
        /// </summary>
        public static void KozelebbiCimDarabolas(string cim, ref string KozteruletNeve, ref string KozteruletJellege, ref string Hazszam, string irsz)
        {

            // The three ref outputs are cleared first, so an empty address returns three empty
            // strings rather than the caller's old values.
            KozteruletNeve = "";
            KozteruletJellege = "";
            Hazszam = "";
            if (cim == "")
                return;

            CimDarabolo cimdarabolo = new CimDarabolo();
            //ertek megvaltozasanak jelzesere nem tudok mit idean mast
            bool tmp;
            // The change flag reported by the parser is read into tmp and then ignored.
            cimdarabolo.CimDarabolas(cim, ref KozteruletNeve, ref KozteruletJellege, ref Hazszam, AddressParser.getInstance(), out tmp, irsz);
        }
  

        public void UpdatePartnerEsCimadat(PartnerEntity partnerEntity, CimekEntity cimekEntity, bool ugyfeladat1Update, bool ugyfeladat2Update)
        {
            TelefonszamJavitas(partnerEntity);
            // In non-persistent mode this call creates the _uow that the next line commits, so the
            // two lines must stay in this order.
            GetPartnerAdatokRepository().UpdatePartnerEsCimadat(partnerEntity, cimekEntity, ugyfeladat1Update, ugyfeladat2Update);
            _uow.Commit();
        }

        public IList<CimekEntity> Cimadatok(bool reloadFromDbatabase = false)
        {
            // Reloading only has an effect in persistent mode, because the non-persistent path
            // already builds a fresh unit of work on each call.
            if (reloadFromDbatabase)
                ResetPersistentContext();

            return GetPartnerAdatokRepository().Cimadatok();
        }

        public VirtualQueryableCollectionView Cimadatok2(bool nemhasznalt = false)
        {
            var query = GetPartnerAdatokRepository().Cimadatok2();

            // The view loads rows from the query on demand, 40 at a time, instead of materialising
            // the whole result.
            return new VirtualQueryableCollectionView(query)
            {
                LoadSize = 40

            };
        }

        public void DeletePartner(PartnerEntity Partner)
        {
            this.GetPartnerAdatokRepository().DeletePartner(Partner);
            this._uow.Commit();
        }
        public void DeleteCimekEntities(List<CimekEntity> CimekEntites)
        {
            // Removes the given addresses, then removes partners that are left with no address;
            // neither step is committed here.
            this.GetPartnerAdatokRepository().DeleteCimekEntites(CimekEntites);
            this.GetPartnerAdatokRepository().DeleteCimekNelkuliPartnerEntites();

            // Rebuilds the persistent context so later reads do not see the deleted entities from
            // the old unit of work.
            this.ResetPersistentContext();

            var Context = this.GetPartnerAdatokRepository();
        }
        public void UpdatePartner(Partner Partner)
        {
            // Converts the model object to an entity and goes through the same phone normalisation
            // and commit as the entity overload.
            this.UpdatePartner(Partner.GetPartnerEntity());
        }
        public void UpdatePartner(PartnerEntity Partner)
        {
            TelefonszamJavitas(Partner);
            this.GetPartnerAdatokRepository().UpdatePartner(Partner);
            this._uow.Commit();
        }
        public void UpdateCim(CimekEntity Cim)
        {
            this.GetPartnerAdatokRepository().UpdateCim(Cim);
            this._uow.Commit();
        }

        /// <summary>
        ///  a metódus meghatározza hogy a cimek es partner admar módisitottek e és ez alapján kritéria a beszurase
        /// a RepositoryBase UpdateEntity metodusához hiszen ott is lefut ez a mogi ellnenőrzés
        /// a Self type-ra egyszerüsitve 
        /// </summary>
        public void ModositottPartnerVagyCimadat(PartnerEntity PartnerEntity, CimekEntity CimekEntity, out bool PartnerEntityModositva, out bool CimekEntityModositva, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate, out bool CanSaveAsNewPartner)
        {
            // Only reports which entities differ and whether saving as a new partner is allowed;
            // nothing is written or committed.
            GetPartnerAdatokRepository().ModositottPartnerVagyCimadat(PartnerEntity, CimekEntity, out PartnerEntityModositva, out CimekEntityModositva, Ugyfeladat1Update, Ugyfeladat2Update, CimadatMegjegyzesUpdate, out CanSaveAsNewPartner);
        }

        public void SavePartnerEsCimadat(PartnerEntity PartnerEntity, CimekEntity CimekEntity, bool NoCommit, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate)
        {
            TelefonszamJavitas(PartnerEntity);
            GetPartnerAdatokRepository().SavePartnerEsCimadat(PartnerEntity, CimekEntity, Ugyfeladat1Update, Ugyfeladat2Update, CimadatMegjegyzesUpdate);
            // With NoCommit true the changes stay pending in the current unit of work and are not
            // saved by this call.
            if (!NoCommit)
            {
                _uow.Commit();
            }
        }

        public void SaveCimadat(CimekEntity Cim, bool NoCommit = false)
        {
            GetPartnerAdatokRepository().AddCimadat(Cim);
            if (!NoCommit)
            {
                _uow.Commit();
            }

        }

        public CimekEntity GetCim(long CimId)
        {
            return GetPartnerAdatokRepository().GetCim(CimId);
        }

        public PartnerEntity GetPartner_By_Nev_Email_Telefon_PartnerKod(string Nev, string Email, string Telefonszam, string PartnerKod)
        {
            string formazotttelefonszam = "";
            // A missing phone is searched as an empty string, but a given phone that fails
            // validation ends the lookup with null before the repository is queried.
            if (!string.IsNullOrEmpty(Telefonszam))
            {
                var formazottTelefonszam = PartnerEllenorzes.TelefonszamFormazas(Telefonszam);
                if (!formazottTelefonszam.isValid)
                    return null;
                formazotttelefonszam = formazottTelefonszam.FormazottErtek;
            }
            return GetPartnerAdatokRepository().GetPartner_By_Nev_Email_Telefon_PartnerKod(Nev, Email, formazotttelefonszam, PartnerKod);

        }

        public PartnerEntity GetPartner_By_PartnerKod(string Partnerkod)
        {
            return GetPartnerAdatokRepository().GetPartner_By_PartnerKod(Partnerkod);

        }

        public PartnerEntity GetPartner_By_Id(long pId)
        {
            return GetPartnerAdatokRepository().GetPartner_By_Id(pId);
        }

        public IList<PartnerEntity> SearchPartnerek_By_PartnerKod(string Partnerkod)
        {
            return GetPartnerAdatokRepository().SearchPartnerek_By_PartnerKod(Partnerkod);
        }
        public IList<CimekEntity> SearchCimek(string QueryString)
        {
            return GetPartnerAdatokRepository().SearchCimek(QueryString);
        }
        public IList<CimekEntity> GetAllCimek()
        {
            return GetPartnerAdatokRepository().GetAllCim();
        }

        public IList<CimekEntity> SearchCimekByPartnerKodContains(string QueryString)
        {
            return GetPartnerAdatokRepository().SearchCimekByPartnerKodContains(QueryString);
        }


        public IList<CimekEntity> GetCimek(long PartnerId, string KezbesitesModja)
        {
            return GetPartnerAdatokRepository().GetCimek(PartnerId, KezbesitesModja);
        }

        public long GetLetezoCimId(CimekEntity CimekEntity)
        {
            return GetPartnerAdatokRepository().GetLetezoCimId(CimekEntity);
        }
        private void ResetPersistentContext()
        {
            // Does nothing in non-persistent mode. PersistentContext is cleared before Dispose so
            // that the next line creates a new unit of work and repository instead of returning
            // the old one.
            if (PersistentContext != null)
            {
                this.PersistentContext = null;
                Dispose();
                this.PersistentContext = GetPartnerAdatokRepository();
            }
        }

        private IPartnerAdatokRepository GetPartnerAdatokRepository()
        {
            if (PersistentContext == null)
            {
                // Each call here replaces _uow without disposing the previous instance.
                _uow = new UnitOfWorkLocalDb((string)null);
                var rep = _uow.PartnerRepo;
                return rep;
            }
            else
                return PersistentContext;
        }
        /// <summary>
        /// Importálja a Partner és címadatokat
        /// </summary>
        public void ImportPartnerekEsCimek(List<PartnerImportItemPOCO> importPartnerTetelek)
        {
            // The import is passed to the repository without a commit in this method.
            GetPartnerAdatokRepository().ImportPartnerekEsCimek(importPartnerTetelek);
        }

        public void KozelebbiCimadatBontas(PartnerImportItemPOCO item)
        {
            // Splitting runs only when all three address parts are empty and the full address is
            // not; for example Cim "Fő utca 12" with empty parts is split into street name, type
            // and house number, while an item with any part already filled keeps its values.
            if (item.KozteruletNev == "" && item.KozteruletJelleg == "" && item.Hazszam == "" && item.Cim != "")
            {
                string KozteruletNeve = "";
                string KozteruletJellege = "";
                string Hazszam = "";
                KozelebbiCimDarabolas(item.Cim, ref KozteruletNeve, ref KozteruletJellege, ref Hazszam,item.Iranyitoszam);
                item.KozteruletNev = KozteruletNeve;
                item.KozteruletJelleg = KozteruletJellege;
                item.Hazszam = Hazszam;
            }
        }

        public void DeleteAllUgyfeladat()
        {
            GetPartnerAdatokRepository().DeleteAllUgyfeladat();
            // Commits the unit of work created by the repository call just above.
            _uow.Commit();
        }
    }
}
