/*
 * Forwards partner and address reads, searches, saves, deletes and imports to an
 * INemzetkoziPartnerAdatokRepository taken from a UnitOfWorkLocalDb, and commits the unit of work
 * after many of the writes. In the default mode each call asks GetPartnerAdatokRepository for a
 * repository, which creates a new unit of work and stores it in _uow. In persistent mode one
 * repository and its unit of work are kept across calls until ResetPersistentContext replaces
 * them. Write methods fetch the repository before calling _uow.Commit, because that fetch is what
 * points _uow at the unit of work holding the change.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.DataRepository.Nemzetkozi;
using Cimiratkitolto.Model.Nemzetkozi;
using System;
using System.Collections.Generic;
using Telerik.Windows.Data;

namespace Cimiratkitolto.Logic.Nemzetkozi
{
    public class NemzetkoziPartnerAdatokManager : IDisposable
    {
        #region fields
        /// <summary>
        /// Non-null only in persistent mode; when set, GetPartnerAdatokRepository returns it
        /// instead of opening a new unit of work.
        /// </summary>
        INemzetkoziPartnerAdatokRepository PersistentContext;
        /// <summary>
        /// The unit of work most recently created by GetPartnerAdatokRepository; Commit and Dispose
        /// act on this one.
        /// </summary>
        UnitOfWorkLocalDb _uow;
        #endregion
        #region public interface
        public NemzetkoziPartnerAdatokManager() : this(false){}

        public NemzetkoziPartnerAdatokManager(bool persistent)
        {            
            // In persistent mode GetPartnerAdatokRepository runs while PersistentContext is still
            // null, so it creates _uow and its repository, and both are then kept.
            PersistentContext = persistent ? GetPartnerAdatokRepository() : null;
        }

        public void Dispose()
        {
            // In the default mode _uow stays null until the first repository request.
            if(_uow != null)
                _uow.Dispose();
        }

        void TelefonszamJavitas(NemzetkoziPartnerEntity nemzetkoziPartnerEntity)
		{
           
		}

		public void UpdatePartnerEsCimadat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity, NemzetkoziCimekEntity nemzetkoziCimekEntity, bool ugyfeladat1Update, bool ugyfeladat2Update)
        {            
            GetPartnerAdatokRepository().UpdatePartnerEsCimadat(nemzetkoziPartnerEntity, nemzetkoziCimekEntity, ugyfeladat1Update, ugyfeladat2Update);
            // Commits the unit of work that the repository call above created or reused.
            _uow.Commit();
        }

        public IList<NemzetkoziCimekEntity> Cimadatok(bool reloadFromDbatabase = false)
        {
            if(reloadFromDbatabase)
            {
                // Has an effect only in persistent mode, because in the default mode each call
                // already reads through a new unit of work.
                ResetPersistentContext();
            }
            return GetPartnerAdatokRepository().Cimadatok();
        }

        public VirtualQueryableCollectionView Cimadatok2(bool nemhasznalt = false)
        {
            // The Telerik view loads items on demand from the repository's query, in blocks of 40.
            return new VirtualQueryableCollectionView(GetPartnerAdatokRepository().Cimadatok2()) { LoadSize = 40 };
        }

        public void DeletePartner(NemzetkoziPartnerEntity NemzetkoziPartner)
        {
            GetPartnerAdatokRepository().DeletePartner(NemzetkoziPartner);
            _uow.Commit();
        }
        
        public void DeleteCimekEntities(List<NemzetkoziCimekEntity> CimekEntites)
        {
            GetPartnerAdatokRepository().DeleteCimekEntites(CimekEntites);
            // After the addresses are deleted, a second repository call removes partners that are
            // left without any address.
            GetPartnerAdatokRepository().DeleteCimekNelkuliPartnerEntites();
            // In persistent mode this drops the kept context and opens a fresh one, so later reads
            // go through a new unit of work.
            ResetPersistentContext();
            GetPartnerAdatokRepository();
        }
        
        public void UpdatePartner(NemzetkoziPartner Partner)
        {
            // Converts through GetPartnerEntity, so only the scalar partner fields reach the
            // repository and the wrapper's addresses are not passed.
            UpdatePartner(Partner.GetPartnerEntity());
        }

        public void UpdatePartner(NemzetkoziPartnerEntity NemzetkoziPartner)
        {
            GetPartnerAdatokRepository().UpdatePartner(NemzetkoziPartner);
            _uow.Commit();
        }

        public void UpdateCim(NemzetkoziCimekEntity Cim)
        {
            GetPartnerAdatokRepository().UpdateCim(Cim);
            _uow.Commit();
        }

        public void ModositottPartnerVagyCimadat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity, NemzetkoziCimekEntity nemzetkoziCimekEntity, out bool PartnerEntityModositva, 
            out bool CimekEntityModositva, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate, out bool CanSaveAsNewPartner)
        {
            // Only asks the repository which parts differ and whether the data could be saved as a
            // new partner; nothing is committed.
            GetPartnerAdatokRepository().ModositottPartnerVagyCimadat(nemzetkoziPartnerEntity, nemzetkoziCimekEntity, out PartnerEntityModositva, out CimekEntityModositva, Ugyfeladat1Update, Ugyfeladat2Update, CimadatMegjegyzesUpdate, out CanSaveAsNewPartner);
        }

        public void SavePartnerEsCimadat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity, NemzetkoziCimekEntity nemzetkoziCimekEntity, bool NoCommit, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate)
		{
            GetPartnerAdatokRepository().SavePartnerEsCimadat(nemzetkoziPartnerEntity, nemzetkoziCimekEntity, Ugyfeladat1Update, Ugyfeladat2Update, CimadatMegjegyzesUpdate);

            // With NoCommit the change stays pending in the current unit of work. A later commit
            // reaches it only if the same _uow is still in use, as it is in persistent mode.
            if (!NoCommit)
                _uow.Commit();
        }        

        public void SaveCimadat(NemzetkoziCimekEntity Cim, bool NoCommit = false)
        {
            GetPartnerAdatokRepository().AddCimadat(Cim);

            if (!NoCommit)
                _uow.Commit();
        }

        public NemzetkoziCimekEntity GetCim(long CimId)
        {
            return GetPartnerAdatokRepository().GetCim(CimId);
        }

        public NemzetkoziPartnerEntity GetPartner_By_Nev_Email_Telefon_PartnerKod(string Nev, string Email, string Telefonszam, string PartnerKod)
        {
            string TelefonszamConvert = "";
            // The phone number is passed to the repository unchanged.
            TelefonszamConvert = Telefonszam;

            return GetPartnerAdatokRepository().GetPartner_By_Nev_Email_Telefon_PartnerKod(Nev, Email, TelefonszamConvert, PartnerKod);
        }

        public NemzetkoziPartnerEntity GetPartner_By_PartnerKod(string Partnerkod)
		{
            return GetPartnerAdatokRepository().GetPartner_By_PartnerKod(Partnerkod);
		}

        public NemzetkoziPartnerEntity GetPartner_By_Id(long pId)
		{
            return GetPartnerAdatokRepository().GetPartner_By_Id(pId);
		}


        public IList<NemzetkoziPartnerEntity> SearchPartnerek_By_PartnerKod(string Partnerkod)
        {            
            return GetPartnerAdatokRepository().SearchPartnerek_By_PartnerKod(Partnerkod);
        }

        public IList<NemzetkoziCimekEntity> SearchCimek(string QueryString)
        {            
            return GetPartnerAdatokRepository().SearchCimek(QueryString);
        }

        public IList<NemzetkoziCimekEntity> GetAllCimek()
        {
            return GetPartnerAdatokRepository().GetAllCim();
        }

        public IList<NemzetkoziCimekEntity> SearchCimekByPartnerKodContains(string QueryString)
        {            
            return GetPartnerAdatokRepository().SearchCimekByPartnerKodContains(QueryString);
        }

        public IList<NemzetkoziCimekEntity> GetCimek(long PartnerId, string KezbesitesModja)
        {                      
            return GetPartnerAdatokRepository().GetCimek(PartnerId, KezbesitesModja);
        }

        public long GetLetezoCimId(NemzetkoziCimekEntity nemzetkoziCimekEntity)
        {
            return GetPartnerAdatokRepository().GetLetezoCimId(nemzetkoziCimekEntity);
        }

        #endregion

        #region private implementation
        private void ResetPersistentContext()
        {
            // Does nothing in the default mode.
            if(PersistentContext != null)
            {
                // Cleared first so that the GetPartnerAdatokRepository call below creates a new
                // unit of work instead of returning the old repository.
                PersistentContext = null;
                // Disposes the old _uow, which owned the previous persistent repository.
                this.Dispose();
                PersistentContext = GetPartnerAdatokRepository();
            }
        }

        private INemzetkoziPartnerAdatokRepository GetPartnerAdatokRepository()
        {
            if(PersistentContext == null)
            {
                // Replaces _uow each time it runs, so a Commit that follows acts on this new unit
                // of work.
                _uow = new UnitOfWorkLocalDb((string)null);
                return _uow.NemzetkoziPartnerRepo;
            }
            else
                return PersistentContext;
        }

        public void ImportPartnerekEsCimek(List<NemzetkoziPartnerImportItemPOCO> importPartnerTetelek)
        {
            // Unlike the update methods, no _uow.Commit follows this call.
            GetPartnerAdatokRepository().ImportPartnerekEsCimek(importPartnerTetelek);
        }

        public void DeleteAllUgyfeladat()
        {
            GetPartnerAdatokRepository().DeleteAllUgyfeladat();
            _uow.Commit();
        }

        #endregion
    }
}
