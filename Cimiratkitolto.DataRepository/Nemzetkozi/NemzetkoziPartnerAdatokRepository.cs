/*
 * Stores and looks up international partners and their addresses in a local SQLite database,
 * partly through two generic repositories that share one context handle and partly through raw SQL
 * with explicit transactions. A partner is recognised throughout by the combination of name,
 * e-mail, phone number and partner code. An address is recognised by its partner, delivery mode,
 * postcode, settlement, street address and country code, with small variations between methods.
 * ModositottPartnerVagyCimadat reports what a caller's edit would change, while
 * SavePartnerEsCimadat and UpdatePartnerEsCimadat merge entities into existing rows instead of
 * creating duplicates. Bulk import goes through a staging table: rows are loaded, their Ugyfeladat
 * values are reconciled, missing partners and addresses are inserted and partner ids are copied
 * back, all in one transaction.
 */
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SQLite;
using System.Linq;

namespace Cimiratkitolto.DataRepository.Nemzetkozi
{
    /*
     * Megjegyzések
     *   Mivel a Linq like vagyis contains esetében a tárolási illetve keresési folyamatban 
     *   nem egységesített módon kezeli az ékezetes karaktereket nem szabad ilyet teszteni és
     *   szűrni.
     */

    internal class NemzetkoziPartnerAdatokRepository : INemzetkoziPartnerAdatokRepository
    {
       

        /// <summary>
        /// Both repositories are built on the same context handle, so entities loaded through one
        /// and inserted or changed through the other belong to that one context. The methods below
        /// change loaded entities in place and call no save themselves.
        /// </summary>
        private readonly LocalRepositoryBase<NemzetkoziCimekEntity> _nemzetkoziCimekRepo;
        private readonly LocalRepositoryBase<NemzetkoziPartnerEntity> _nemzetkoziPartnerRepo;
        /// <summary>
        /// _c and _db are set only by Cimadatok2 and hold the last query and context it created.
        /// </summary>
        private IQueryable<NemzetkoziCimekEntity> _c;
        /// <summary>
        /// Kept from the constructor; the methods here reach the database through the two
        /// repositories or through AdatbazisManager.
        /// </summary>
        private ILocalDbContextHandle _ctx;
        private LocalDataContext _db;

        public NemzetkoziPartnerAdatokRepository(ILocalDbContextHandle ctx)
        {
            _ctx = ctx;
            _nemzetkoziCimekRepo = new LocalRepositoryBase<NemzetkoziCimekEntity>(ctx);
            _nemzetkoziPartnerRepo = new LocalRepositoryBase<NemzetkoziPartnerEntity>(ctx);
        }

        public IList<NemzetkoziCimekEntity> Cimadatok()
        {
            // Only addresses that have a partner are returned, with Partner loaded eagerly through
            // the second argument.
            return _nemzetkoziCimekRepo.Find(c => c.Partner != null, c => c.Partner);
        }
        /// <summary>
        /// Unlike the repositories, opens its own LocalDataContext on a new SQLite connection at
        /// each call, so entities read through it are not tracked by the shared context handle. The
        /// returned query is deferred: it reads addresses with their partners, ordered by Id, only
        /// when the caller enumerates it.
        /// </summary>
        public IQueryable<NemzetkoziCimekEntity> Cimadatok2()
        {
            // The provider is looked up by its invariant name, so the System.Data.SQLite provider
            // has to be registered for DbProviderFactories.
            DbConnection conn = DbProviderFactories.GetFactory("System.Data.SQLite").CreateConnection();
            conn.ConnectionString = string.Format("Data Source={0}", Config.Database.LocalDbFileName);

            _db = new LocalDataContext(conn);
            _c = _db.Set<NemzetkoziCimekEntity>().Include(x => x.Partner).OrderBy(x => x.Id);
            return _c;
        }

        /// <summary>
        /// Compares the caller's edited partner and address with what is stored and reports through
        /// the out flags; it writes nothing. The Update flags decide whether Ugyfeladat1,
        /// Ugyfeladat2 and the address Megjegyzes take part in the comparison.
        /// </summary>
        public void ModositottPartnerVagyCimadat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity, NemzetkoziCimekEntity nemzetkoziCimekEntity, out bool PartnerEntityModositva, out bool CimekEntityModositva, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate, out bool CanSaveAsNewPartner)
        {
            // All flags start false, so a partner or address that cannot be found leaves its flag
            // false.
            PartnerEntityModositva = false;
            CimekEntityModositva = false;
            CanSaveAsNewPartner = false;

            // Only the literal "+36" text is removed, wherever it occurs. For example, "+3612345"
            // and "12345" then compare equal, while any other prefix is compared as written.
            Func<string, string> removeWorldFlags = (k) =>
            {
                k = k.Replace("+36", "");
                return k;
            };

            // Two nulls count as equal and a null against a value as different; non-null values
            // are compared after the prefix removal. Only phone and fax go through this, so every
            // other field is compared exactly.
            Func<string, string, bool> komparator = (t1, t2) =>
            {
                if (t1 != null && t2 != null)
                {
                    return removeWorldFlags(t1) == removeWorldFlags(t2);
                }
                if (t1 == null && t2 == null)
                {
                    return true;
                }
                return false;
            };

            // && binds tighter than ||, so a partner matches either by the same Id or by all four
            // of name, phone, e-mail and code. A new entity whose Id matches no row can still be
            // found through its four key fields.
            NemzetkoziPartnerEntity partner = _nemzetkoziPartnerRepo.FirstOrDefault(p => p.Id == nemzetkoziPartnerEntity.Id || p.Nev.Equals(nemzetkoziPartnerEntity.Nev) && p.Telefonszam == nemzetkoziPartnerEntity.Telefonszam && p.Email == nemzetkoziPartnerEntity.Email && p.PartnerKod == nemzetkoziPartnerEntity.PartnerKod);
            // Ignores Id: true only when no stored partner, including the one being edited, has
            // this exact name, phone, e-mail and code. Editing any of those four makes saving as a
            // new partner possible.
            CanSaveAsNewPartner = (_nemzetkoziPartnerRepo.FirstOrDefault(p => p.Nev.Equals(nemzetkoziPartnerEntity.Nev) && p.Telefonszam == nemzetkoziPartnerEntity.Telefonszam && p.Email == nemzetkoziPartnerEntity.Email && p.PartnerKod == nemzetkoziPartnerEntity.PartnerKod) == null ? true : false);

            if (partner != null)
            {
                // Name, e-mail, organisation name and code are compared exactly, and phone and fax
                // through komparator. Ugyfeladat1 and Ugyfeladat2 count only when their Update
                // flag is set.
                if (partner.Email != nemzetkoziPartnerEntity.Email ||
           partner.Nev != nemzetkoziPartnerEntity.Nev ||
           partner.SzervezetNev != nemzetkoziPartnerEntity.SzervezetNev ||
           partner.PartnerKod != nemzetkoziPartnerEntity.PartnerKod ||
           !komparator(partner.Telefonszam, nemzetkoziPartnerEntity.Telefonszam) ||
           !komparator(partner.Fax, nemzetkoziPartnerEntity.Fax) ||
           (Ugyfeladat1Update && partner.Ugyfeladat1 != nemzetkoziPartnerEntity.Ugyfeladat1) ||
           (Ugyfeladat2Update && partner.Ugyfeladat2 != nemzetkoziPartnerEntity.Ugyfeladat2))
                {
                    PartnerEntityModositva = true;
                }
            }

            // Looked up by Id only; an address whose Id is not in the table leaves
            // CimekEntityModositva false.
            NemzetkoziCimekEntity cim = _nemzetkoziCimekRepo.FirstOrDefault(C => C.Id == nemzetkoziCimekEntity.Id);
            if (cim != null)
            {
                // Megjegyzes counts as a change only when CimadatMegjegyzesUpdate is set.
                if (cim.Irsz != nemzetkoziCimekEntity.Irsz ||
                    cim.KezbesitesiMod != nemzetkoziCimekEntity.KezbesitesiMod ||
                    cim.Megnevezes != nemzetkoziCimekEntity.Megnevezes ||
                    cim.OrszagKod != nemzetkoziCimekEntity.OrszagKod ||
                    cim.Telepules != nemzetkoziCimekEntity.Telepules ||
                    cim.Cim != nemzetkoziCimekEntity.Cim ||
                    (CimadatMegjegyzesUpdate && cim.Megjegyzes != nemzetkoziCimekEntity.Megjegyzes))
                {
                    // A changed address is reported only when no other address of this partner
                    // already has the new values; Megjegyzes is left out of this match. Changing
                    // to another address of the same partner leaves CimekEntityModositva false.
                    cim = _nemzetkoziCimekRepo.FirstOrDefault(c => c.PartnerId == nemzetkoziCimekEntity.PartnerId && c.Id != nemzetkoziCimekEntity.Id &&
                                                                           c.Irsz == nemzetkoziCimekEntity.Irsz &&
                                                                           c.OrszagKod == nemzetkoziCimekEntity.OrszagKod &&
                                                                           c.KezbesitesiMod == nemzetkoziCimekEntity.KezbesitesiMod &&
                                                                           c.Megnevezes == nemzetkoziCimekEntity.Megnevezes &&
                                                                           c.Telepules == nemzetkoziCimekEntity.Telepules &&
                                                                           c.Cim == nemzetkoziCimekEntity.Cim );

                    // cim is reused here, so null now means that none of the partner's other
                    // addresses already has these values.
                    if (cim == null)
                    {
                        CimekEntityModositva = true;
                    }
                }
            }
        }

        /// <summary>
        /// 0 stands for no match. The lookup uses the entity's own PartnerId and ignores Megnevezes
        /// and Megjegyzes.
        /// </summary>
        public long GetLetezoCimId(NemzetkoziCimekEntity nemzetkoziCimekEntity) 
        {
            var c = GetLetezoCim(nemzetkoziCimekEntity.PartnerId, nemzetkoziCimekEntity);
            if (c == null)
                return 0; else
                return c.Id;
        }


        /// <summary>
        /// Saves a partner and an address while reusing stored rows. A partner is reused when name,
        /// e-mail, phone and code all match; otherwise the given entity is inserted. A partner code
        /// is kept only while no other partner holds it, and Ugyfeladat fields are written only
        /// when their Update flag is set. CimadatMegjegyzesUpdate is not read here.
        /// </summary>
        public void SavePartnerEsCimadat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity,NemzetkoziCimekEntity nemzetkoziCimekEntity, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate)
        {
            //keressünk olyan partnert mint akit fel akarunk venni
            var Partner = _nemzetkoziPartnerRepo.FirstOrDefault(p =>
                         p.Nev == nemzetkoziPartnerEntity.Nev &&
                         p.Email == nemzetkoziPartnerEntity.Email &&
                         p.Telefonszam == nemzetkoziPartnerEntity.Telefonszam &&
                         p.PartnerKod == nemzetkoziPartnerEntity.PartnerKod);

            // No partner has these four values, so the given entity becomes a new partner. For
            // example, an edit that only changes the phone number lands here even though a partner
            // with the old number still exists, and that old partner is left as it is.
            if (Partner == null)
            {

                //vissza keresünk, hátha léteznek a partnerek, ezért
                //még egyszer le kell ellenőrizni, mert az első
                //körben nem léptettuk meg azt, hogy két partnátr sem
                //lehet olyan vonatkozásban, hogy megegyezik a partnerKoduk
                if (_nemzetkoziPartnerRepo.FirstOrDefault(P => P.PartnerKod == nemzetkoziPartnerEntity.PartnerKod) != null)
                {
                    //ha változott az adat, de a partnér kódja létezel, akkor azt kinullázzuk, mert 
                    //nem lehet egyetlen partnekódot sem két partnernejk megadni.
                    nemzetkoziPartnerEntity.PartnerKod = "";
                }

                // A new partner gets empty Ugyfeladat values instead of the caller's when the flag
                // is off, so the stored value is "" rather than whatever the entity carried.
                if (Ugyfeladat1Update == false)
                {
                    nemzetkoziPartnerEntity.Ugyfeladat1 = string.Empty;
                }

                if (Ugyfeladat2Update == false)
                {
                    nemzetkoziPartnerEntity.Ugyfeladat2 = string.Empty;
                }

                // The address is tied to the new partner through the navigation property rather
                // than through PartnerId, so the link does not depend on the partner's Id having
                // been assigned yet.
                _nemzetkoziPartnerRepo.Insert(nemzetkoziPartnerEntity);
                nemzetkoziCimekEntity.Partner = nemzetkoziPartnerEntity;
                _nemzetkoziCimekRepo.Insert(nemzetkoziCimekEntity);


              
            }
            else
            {


                // Partner matched on this same code, so this query finds either Partner itself or
                // another partner holding the same code.
                var azonosPartnerKoduPartner = _nemzetkoziPartnerRepo.FirstOrDefault(P => P.PartnerKod == nemzetkoziPartnerEntity.PartnerKod);

                // When the code is free or already belongs to Partner, it stays on Partner.
                if (azonosPartnerKoduPartner == null || (azonosPartnerKoduPartner != null && azonosPartnerKoduPartner.Id == Partner.Id))
                {
                    Partner.PartnerKod = nemzetkoziPartnerEntity.PartnerKod;
                }

                // When another partner also holds this code, the incoming entity's code is
                // blanked, and the other partner keeps the code as stored.
                if (azonosPartnerKoduPartner != null && azonosPartnerKoduPartner.Id != Partner.Id)
                {
                    nemzetkoziPartnerEntity.PartnerKod = "";
                }

                // Only flagged Ugyfeladat fields overwrite the stored partner; organisation name
                // and fax are not copied in this branch.
                if (Ugyfeladat1Update)
                {
                    Partner.Ugyfeladat1 = nemzetkoziPartnerEntity.Ugyfeladat1;
                } 

                if (Ugyfeladat2Update)
                {
                    Partner.Ugyfeladat2 = nemzetkoziPartnerEntity.Ugyfeladat2;
                }

                // The address is added under the existing partner unless one with the same
                // delivery mode, postcode, settlement, street address and country code is already
                // there. A differing Megnevezes or Megjegyzes alone does not create a new row.
                if (GetLetezoCim(Partner.Id, nemzetkoziCimekEntity) == null)
                {
                    nemzetkoziCimekEntity.PartnerId = Partner.Id;
                    _nemzetkoziCimekRepo.Insert(nemzetkoziCimekEntity);
                }
            }

        }

       

        /// <summary>
        /// Applies an edit to a stored partner, looked up by Id, and to its address. When another
        /// partner already has the edited name, e-mail, phone and code, the edit is merged into
        /// that partner. It receives fax, organisation name and flagged Ugyfeladat values, and the
        /// address is added to it unless an identical one exists; the partner with the original Id
        /// is not changed. Otherwise the partner with the Id is updated in place, and the address
        /// is either updated by Id or added through AddCimadat.
        /// </summary>
        public void UpdatePartnerEsCimadat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity, NemzetkoziCimekEntity nemzetkoziCimekEntity, bool Ugyfeladat1Update, bool Ugyfeladat2Update)
        {
            /*
             * Ha első körben updatenek egy partner idjával, akkor először is ellenőrizni kell, hogy létezik-e egy olyan más,
             * amelyik a tulajdonságai vonatkozásában teljesen azonos. Azt mondjuk az a létező és nem az "iddel" partner.
             * Az "iddel" partnert törölni kellene? Vagy sem.
             * Minden esetben létrehoznánk egy olyan ercsesztetett eseménysort, hogy nem is lesz egyetlen partnerünk sem.
             * 
            */
            var NemzetkoziPartner = _nemzetkoziPartnerRepo.SingleOrDefault(P => P.Id == nemzetkoziPartnerEntity.Id);

            // Nothing happens when the Id is unknown, so this method never creates a partner.
            if (NemzetkoziPartner == null)
                return;

            //megnézzük, hogy létezik e  másik hasonló partner
            var azonosNemzetkoziPartnerEntity = _nemzetkoziPartnerRepo.SingleOrDefault(p =>
                                                                             p.Nev == nemzetkoziPartnerEntity.Nev &&
                                                                             p.Email == nemzetkoziPartnerEntity.Email &&
                                                                             p.Telefonszam == nemzetkoziPartnerEntity.Telefonszam &&
                                                                             p.PartnerKod == nemzetkoziPartnerEntity.PartnerKod
                                                                            );

            //ha létezik, akkor nem a partner iddel rendelkező partnert updetáljuk, hanem a partnerben lévő tulajdonságokat átadjuk a létező partnernének. 
            //Ezzel az érvel nem a partner-id-val rendelkezőt updatetejük hanem azt aki létezik felyülírjuk az aki létezik adatat és magát pedig HAGYJUK.

            if (azonosNemzetkoziPartnerEntity != null && azonosNemzetkoziPartnerEntity.Id != nemzetkoziPartnerEntity.Id)
            {
                //a jelenlegit updatetjünk

                NemzetkoziPartner = azonosNemzetkoziPartnerEntity;
                // Name, e-mail, phone and code on this partner already equal the edited values, so
                // only fax and organisation name are copied.
                NemzetkoziPartner.Fax = nemzetkoziPartnerEntity.Fax;
                NemzetkoziPartner.SzervezetNev = nemzetkoziPartnerEntity.SzervezetNev;

                if (Ugyfeladat1Update)
                {
                    NemzetkoziPartner.Ugyfeladat1 = nemzetkoziPartnerEntity.Ugyfeladat1;
                }

                if (Ugyfeladat2Update)
                {
                    NemzetkoziPartner.Ugyfeladat2 = nemzetkoziPartnerEntity.Ugyfeladat2;
                }

                // Unlike GetLetezoCim, this match includes Megjegyzes and leaves out Megnevezes,
                // so a different note counts as a different address here.
                var LetezoCim = _nemzetkoziCimekRepo.FirstOrDefault(c => c.PartnerId == azonosNemzetkoziPartnerEntity.Id &&
                                                                         c.OrszagKod == nemzetkoziCimekEntity.OrszagKod &&
                                                                         c.Irsz== nemzetkoziCimekEntity.Irsz&&
                                                                         c.Telepules == nemzetkoziCimekEntity.Telepules&&
                                                                         c.Cim == nemzetkoziCimekEntity.Cim &&
                                                                         c.KezbesitesiMod == nemzetkoziCimekEntity.KezbesitesiMod &&
                                                                         c.Megjegyzes == nemzetkoziCimekEntity.Megjegyzes);

                // A fresh copy made with updateCim is tied to the matched partner and inserted.
                // The caller's entity itself is not inserted, so its Id and PartnerId are not
                // used.
                if (LetezoCim == null)
                {
                    LetezoCim = new NemzetkoziCimekEntity();
                    updateCim(LetezoCim, nemzetkoziCimekEntity);
                    LetezoCim.Partner = NemzetkoziPartner;
                    _nemzetkoziCimekRepo.Insert(LetezoCim);
                }
                else
                {
                    LetezoCim.Megjegyzes = nemzetkoziCimekEntity.Megjegyzes;
                }
            }
            else
            {
                //updatetajuk amit lehet

                updatePartner(NemzetkoziPartner, nemzetkoziPartnerEntity, Ugyfeladat1Update, Ugyfeladat2Update);




                // Found by Id only. When found, all address fields are overwritten and the address
                // is moved to this partner, even if it belonged to another one.
                var NemzetkoziCim = _nemzetkoziCimekRepo.FirstOrDefault(C => C.Id == nemzetkoziCimekEntity.Id, c => c.Partner);


                if (NemzetkoziCim != null)
                {
                    //ha létezik updatetáluk
                    updateCim(NemzetkoziCim, nemzetkoziCimekEntity);
                    NemzetkoziCim.Partner = NemzetkoziPartner;
                }
                else
                {
                    //ha nem létezik insertáljuk
                    AddCimadat(nemzetkoziCimekEntity);
                }
            }
        }

        /// <summary>
        /// Inserts the address only when its partner has none with the same country code, postcode,
        /// settlement and street address. Delivery mode, Megnevezes and Megjegyzes are not
        /// compared, so the same address with another delivery mode is not added, and the method
        /// returns nothing to show whether the insert happened.
        /// </summary>
        public void AddCimadat(NemzetkoziCimekEntity Cim)
        {
            var IroditekAdatai = _nemzetkoziCimekRepo.FirstOrDefault(c => c.PartnerId == Cim.PartnerId &&
                                                                           c.OrszagKod == Cim.OrszagKod &&
                                                                         c.Irsz == Cim.Irsz &&
                                                                         c.Telepules == Cim.Telepules &&
                                                                         c.Cim == Cim.Cim
                                                                         );

            if (IroditekAdatai == null)
            {
                //ez a kezelése annak, ha  de   nem létezhet két ugyanaz a ciodatkúdi összevonva az egyikből
                _nemzetkoziCimekRepo.Insert(Cim);
            }
        }

        /// <summary>
        /// Copies every editable field, partner code included, onto the stored partner with the
        /// same Id, and returns without change when the Id is unknown. Unlike SavePartnerEsCimadat,
        /// it does not look for other partners holding the same code or the same four key values.
        /// </summary>
        public void UpdatePartner(NemzetkoziPartnerEntity NemzetkoziPartner)
        {
            var NemzetkoziPartner2 = _nemzetkoziPartnerRepo.SingleOrDefault(p => p.Id == NemzetkoziPartner.Id);

            if (NemzetkoziPartner2 == null)
                return;

            NemzetkoziPartner2.Nev = NemzetkoziPartner.Nev;
            NemzetkoziPartner2.SzervezetNev = NemzetkoziPartner.SzervezetNev;
            NemzetkoziPartner2.Email = NemzetkoziPartner.Email;
            NemzetkoziPartner2.Telefonszam = NemzetkoziPartner.Telefonszam;
            NemzetkoziPartner2.Fax = NemzetkoziPartner.Fax;
            NemzetkoziPartner2.Ugyfeladat1 = NemzetkoziPartner.Ugyfeladat1;
            NemzetkoziPartner2.Ugyfeladat2 = NemzetkoziPartner.Ugyfeladat2;

            NemzetkoziPartner2.PartnerKod = NemzetkoziPartner.PartnerKod;
        }

        /// <summary>
        /// Overwrites all address fields except PartnerId on the stored address with the same Id;
        /// an unknown Id is ignored. No duplicate check is made against the partner's other
        /// addresses.
        /// </summary>
        public void UpdateCim(NemzetkoziCimekEntity Cim)
        {
            var NemzetkoziCim2 = _nemzetkoziCimekRepo.SingleOrDefault(C => C.Id == Cim.Id);

            if (NemzetkoziCim2 != null)
            {
                NemzetkoziCim2.Irsz = Cim.Irsz;
                NemzetkoziCim2.Telepules = Cim.Telepules;
                NemzetkoziCim2.Cim = Cim.Cim;
                NemzetkoziCim2.KezbesitesiMod = Cim.KezbesitesiMod;

                NemzetkoziCim2.Megnevezes = Cim.Megnevezes;
                NemzetkoziCim2.Megjegyzes = Cim.Megjegyzes;
                NemzetkoziCim2.OrszagKod = Cim.OrszagKod;
            }
        }

        /// <summary>
        /// Deletes the partner's addresses one by one before deleting the partner, so no address is
        /// left pointing at a removed partner. Count is read again on every pass, so the loop ends
        /// only once each Delete has taken the address out of Partner.Cimek.
        /// </summary>
        public void DeletePartner(NemzetkoziPartnerEntity NemzetkoziPartner)
        {
            var Partner = _nemzetkoziPartnerRepo.SingleOrDefault(P => P.Id == NemzetkoziPartner.Id);

            if (Partner != null)
            {
                while (Partner.Cimek.Count > 0)
                {
                    _nemzetkoziCimekRepo.Delete(Partner.Cimek.FirstOrDefault());
                }

                _nemzetkoziPartnerRepo.Delete(Partner);
            }
        }

        public void DeleteCimekEntites(List<NemzetkoziCimekEntity> CimekEntities)
        {
            //ez azert nem egyszerűbb mintha egy loppal törölnénk az elemeket, mert egy az egyben egy contexon töröl
            //és akkor ténylegesen ahány törölnédvagy módosítanod annyi tranzakció keletkezik ebben az esetben
            //1 tranzcakció.

            if (CimekEntities != null && CimekEntities.Count > 0)
            {
                // Works outside the repositories: rows are deleted by raw SQL on a connection to
                // the current user's data file, so entities already loaded through the
                // repositories are not updated by it.
                var ab = new AdatbazisManager();
                using (var conn = ab.GetConnection(FelhasznaloEntity.AktualisFelhasznalo.AdatFajl))
                {
                    conn.Open();
                    var tran = conn.BeginTransaction();

                    // The "?" placeholder is positional: the single parameter is bound by
                    // position, and "@Id" is only the name used to reach it in the loop. One
                    // command is reused for every row, with only its value changed.
                    SQLiteCommand cmd = new SQLiteCommand("DELETE FROM NemzetkoziCimek where id = ?", conn, tran);
                    cmd.Parameters.Add("@Id", DbType.Int64);

                    // An Id that has no row deletes nothing and raises no error.
                    foreach (var CimekEntity in CimekEntities)
                    {
                        cmd.Parameters["@Id"].Value = CimekEntity.Id;
                        cmd.ExecuteNonQuery();
                    }

                    // All the deletes become visible together at commit. If an exception occurs
                    // first, the transaction is never committed and closing the connection
                    // discards it.
                    tran.Commit();
                    conn.Close();
                }
            }
        }


        /// <summary>
        /// Removes every partner that has no address left, for example after DeleteCimekEntites.
        /// Ids are read and deleted inside one transaction, so the list and the deletes see the
        /// same data.
        /// </summary>
        public void DeleteCimekNelkuliPartnerEntites()
        {
            var ab = new AdatbazisManager();

            using (var conn = ab.GetConnection(FelhasznaloEntity.AktualisFelhasznalo.AdatFajl))
            {
                conn.Open();
                var tran = conn.BeginTransaction();

                // NOT EXISTS keeps only partners with zero rows in NemzetkoziCimek; a partner with
                // any address, whatever its delivery mode, stays.
                var t = ab.ExecuteStringQuery("select Id from NemzetkoziPartnerek p1 where not exists(select 1 from NemzetkoziCimek c1 where p1.id = c1.PartnerId)", conn, tran);

                SQLiteCommand cmd = new SQLiteCommand("DELETE FROM NemzetkoziPartnerek where id = ?", conn, tran);
                cmd.Parameters.Add("@Id", DbType.Int64);

                foreach (DataRow Row in t.Rows)
                {
                    cmd.Parameters["@Id"].Value = Row["Id"];
                    cmd.ExecuteNonQuery();
                }

                tran.Commit();
                conn.Close();
            }
        }

        /// <summary>
        /// Merges a list of import rows, each one partner plus one address, into the database. A
        /// null or empty list does nothing and never opens the connection. The staging table is
        /// emptied and filled from the list, then SQL steps run in a fixed order on one
        /// transaction. They reconcile Ugyfeladat inside staging, copy non-empty Ugyfeladat to
        /// existing partners, insert missing partners, write partner Ids back to staging and insert
        /// missing addresses. Each later step reads what earlier ones wrote, so their order
        /// matters.
        /// </summary>
        public void ImportPartnerekEsCimek(List<NemzetkoziPartnerImportItemPOCO> importPartnerTetelek)
        {
            AdatbazisManager ab = new AdatbazisManager();
            using (var conn = ab.GetConnection(FelhasznaloEntity.AktualisFelhasznalo.AdatFajl))
            {
                if (importPartnerTetelek != null && importPartnerTetelek.Count > 0)
                {

                    conn.Open();

                    // The staging table is cleared before the transaction starts, so this delete
                    // is not part of the commit below; rows from an earlier run are removed either
                    // way.
                    ab.ExecSqlCeCommand("DELETE FROM NemzetkoziPartner_import_temp", conn);
                    using (SQLiteTransaction tran = conn.BeginTransaction())
                    {
                        //------------------------------------------------------------------------------
                        // feltöltjük az adatbázist az importált rekordokkal
                        //------------------------------------------------------------------------------


                        SQLiteCommand cmd = new SQLiteCommand(@"INSERT INTO [NemzetkoziPartner_import_temp] ([PartnerNev],[PartnerEmail],[PartnerTelefonszam],[PartnerUgyfeladat1],[PartnerUgyfeladat2],[PartnerPartnerKod],[Irsz],[Telepules],[Cim],[KezbesitesiMod],[Megnevezes],[Megjegyzes],[PartnerSzervezetNev],[PartnerFax],[OrszagKod]) 
VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", conn, tran);

                        // The fifteen positional "?" placeholders are bound in the order the
                        // parameters are added, which has to match the column list above; the
                        // names only serve to set values in the loop.
                        cmd.Parameters.Add("@PartnerNev", DbType.String);
                        //emailcím
                        cmd.Parameters.Add("@PartnerEmail", DbType.String);
                        //telefonszám
                        cmd.Parameters.Add("@PartnerTelefonszam", DbType.String);
                        cmd.Parameters.Add("@PartnerUgyfeladat1", DbType.String);
                        cmd.Parameters.Add("@PartnerUgyfeladat2", DbType.String);
                        cmd.Parameters.Add("@PartnerPartnerKod", DbType.String);
                        //irányítási azonosító
                        cmd.Parameters.Add("@Irsz", DbType.String);
                        //TEL_NEV
                        cmd.Parameters.Add("@Telepules", DbType.String);
                        //UI_KOD_NEV
                        cmd.Parameters.Add("@Cim", DbType.String);
                        cmd.Parameters.Add("@KezbesitesiMod", DbType.String);
                        cmd.Parameters.Add("@Megnevezes", DbType.String);
                        cmd.Parameters.Add("@Megjegyzes", DbType.String);
                        cmd.Parameters.Add("@PartnerSzervezetNev", DbType.String);
                        cmd.Parameters.Add("@PartnerFax", DbType.String);
                        cmd.Parameters.Add("@OrszagKod", DbType.String);

                        foreach (NemzetkoziPartnerImportItemPOCO a in importPartnerTetelek)
                        {
                            cmd.Parameters["@PartnerNev"].Value = a.PartnerNev;
                            cmd.Parameters["@PartnerEmail"].Value = a.Email;
                            cmd.Parameters["@PartnerTelefonszam"].Value = a.Telefonszam;

                            cmd.Parameters["@PartnerUgyfeladat1"].Value = a.Ugyfeladat1;
                            cmd.Parameters["@PartnerUgyfeladat2"].Value = a.Ugyfeladat2;
                            cmd.Parameters["@PartnerPartnerKod"].Value = a.Partnerkod;

                            cmd.Parameters["@Irsz"].Value = a.Iranyitoszam;
                            cmd.Parameters["@Telepules"].Value = a.Telepules;
                            cmd.Parameters["@Cim"].Value = a.Cim;
                            cmd.Parameters["@KezbesitesiMod"].Value = a.KezbesitesiMod;

                            // Megnevezes is always stored as "" for imported rows, so the address
                            // insert at the end matches and groups on an empty Megnevezes.
                            cmd.Parameters["@Megnevezes"].Value = "";
                            cmd.Parameters["@Megjegyzes"].Value = a.Megjegyzes;

                            cmd.Parameters["@PartnerSzervezetNev"].Value = a.SzervezetNev;
                            cmd.Parameters["@PartnerFax"].Value = a.Fax;
                            cmd.Parameters["@OrszagKod"].Value = a.OrszagKod;

                            cmd.ExecuteNonQuery();
                        }


                        // hogyan kell updetelni ugyanazt az impresbeli partnreket - tehát van két partner, amelyikből legalább
                        // egy azonos van, ilyenkor az import file felülírná a partnerben levő ugyfeládatkat, a Dll viszont 
                        // azt kérte , hogy csak akkor módosítsa azt, ha az importált fájlban van ilyen adat
                        ImportTempUpdateTable(ab, conn, tran, "NemzetkoziPartner_import_temp", "PartnerUgyfeladat1",
                                                  "select max(PartnerUgyfeladat1) as PartnerUgyfeladat1, PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod " +
                                                  " from NemzetkoziPartner_import_temp group by PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod having count(*) > 1");

                        // Same as the step before, for Ugyfeladat2. Within each group of staging
                        // rows that share name, e-mail, phone and code and occur more than once,
                        // every row gets the group's largest value. Because "" sorts below any
                        // non-empty text, a group holding "" and "A1" ends with "A1" on both rows,
                        // so an empty cell does not hide a value given on another row.
                        ImportTempUpdateTable(ab, conn, tran, "NemzetkoziPartner_import_temp", "PartnerUgyfeladat2",
                                                  "select max(PartnerUgyfeladat2) as PartnerUgyfeladat2, PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod " +
                                                  " from NemzetkoziPartner_import_temp group by PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod having count(*) > 1");

                        // egy importált fájlban olyan parterek lehetnek, amelyek már léteznek illetve nem
                        // de azokban a partnerekben, amelyek már léteznek a partetekben az ügyfél adatokat
                        // berakja csak akkor, ha azokat nem üres az importált adat

                        ImportTempUpdateTable(ab, conn, tran, "NemzetkoziPartnerek", "Ugyfeladat1",
                                                   "select max(PartnerUgyfeladat1) as Ugyfeladat1, PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod " +
                                                   "from NemzetkoziPartner_import_temp i1 where PartnerUgyfeladat1 != '' and exists (select 1 from NemzetkoziPartnerek p1 where " +
                                                   " i1.[PartnerNev] = p1.Nev and i1.[PartnerEmail]=p1.Email and i1.[PartnerTelefonszam]=p1.Telefonszam and i1.[PartnerPartnerKod]=p1.PartnerKod " +
                                                   ") " +
                                                   " group by PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod ");

                        // Existing partners take the import's Ugyfeladat2 only from rows where it
                        // is not empty, using the largest value per key if several differ.
                        // Partners with no non-empty value in the import keep their stored value.
                        // The Ugyfeladat1 step above works the same way.
                        ImportTempUpdateTable(ab, conn, tran, "NemzetkoziPartnerek", "Ugyfeladat2",
                                                   "select max(PartnerUgyfeladat2) as Ugyfeladat2, PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod " +
                                                   "from NemzetkoziPartner_import_temp i1 where PartnerUgyfeladat2 != '' and exists (select 1 from NemzetkoziPartnerek p1 where " +
                                                   " i1.[PartnerNev] = p1.Nev and i1.[PartnerEmail] = p1.Email and i1.[PartnerTelefonszam] = p1.Telefonszam and i1.[PartnerPartnerKod] = p1.PartnerKod " +
                                                   ") " +
                                                   " group by PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod ");

                        //------------------------------------------------------------------------------
                        // betesszük a NemzetkoziPartnerek táblába azt amelyek nem léteznek
                        //------------------------------------------------------------------------------                   

                        ab.ExecSqlCeCommand(@"insert into NemzetkoziPartnerek ([Nev],[Email],[Telefonszam],[Ugyfeladat1],[Ugyfeladat2],[PartnerKod],[SzervezetNev],[Fax]) 
select distinct [PartnerNev], [PartnerEmail], [PartnerTelefonszam], [PartnerUgyfeladat1], [PartnerUgyfeladat2], [PartnerPartnerKod], [PartnerSzervezetNev], [PartnerFax] 
from NemzetkoziPartner_import_temp i1 where not exists ( select 1 from NemzetkoziPartnerek p1 where 
 i1.[PartnerNev] = p1.Nev and 
 i1.[PartnerEmail] = p1.Email and 
 i1.[PartnerTelefonszam] = p1.Telefonszam and 
 i1.[PartnerPartnerKod] = p1.PartnerKod ) ", conn, tran);



                        //------------------------------------------------------------------------------
                        // a temp táblába beírjuk a partnerek táblából a partnerek azonosítóit
                        //------------------------------------------------------------------------------


                        ImportTempUpdateTable(ab, conn, tran, "NemzetkoziPartner_import_temp", "PartnerId",
                                                    "select [Id] as PartnerId, Nev as PartnerNev, Email as PartnerEmail, Telefonszam as PartnerTelefonszam, PartnerKod as PartnerPartnerKod " +
                                                    " from NemzetkoziPartnerek p1 where exists( select 1 from NemzetkoziPartner_import_temp i1 where " +
                                                    " i1.[PartnerNev] = p1.Nev and i1.[PartnerEmail] = p1.Email and i1.[PartnerTelefonszam] = p1.Telefonszam and i1.[PartnerPartnerKod] = p1.PartnerKod )");



                        //------------------------------------------------------------------------------
                        // betesszük a cim táblába az importált cimadatokat amelyek nem léteznek 
                        //------------------------------------------------------------------------------

                        ab.ExecSqlCeCommand(@"INSERT INTO [NemzetkoziCimek] 
 ([Irsz],[Telepules],[Cim],[PartnerId],[KezbesitesiMod],[Megnevezes],[OrszagKod],[Megjegyzes]) 
 select [Irsz],[Telepules],[Cim],[PartnerId],[KezbesitesiMod],[Megnevezes],[OrszagKod],min([Megjegyzes]) 
 from NemzetkoziPartner_import_temp i1 
 where not exists(select 1 from NemzetkoziCimek c1 where 
 c1.[Irsz] = i1.[Irsz] and 
 c1.[Telepules] = i1.[Telepules] and 
 c1.[Cim] = i1.[Cim] and 
 c1.[PartnerId] = i1.[PartnerId] and 
 c1.[KezbesitesiMod] = i1.[KezbesitesiMod] and 
 c1.[Megnevezes] = i1.[Megnevezes] and 
 c1.[OrszagKod] = i1.[OrszagKod])
 group by [Irsz],[Telepules],[Cim],[PartnerId],[KezbesitesiMod],[Megnevezes], [OrszagKod]
 ", conn, tran);

                        // By this point missing partners were inserted from distinct staging rows,
                        // and each staging row received its partner's Id through the four key
                        // fields. Addresses were then inserted per distinct address and partner,
                        // with the smallest Megjegyzes of the group and without comparing
                        // Megjegyzes against stored rows. The commit makes all of this visible at
                        // once.
                        tran.Commit();
                    }

                    conn.Close();
                }
            }
        }


        /// <summary>
        /// Partner is loaded together with the address.
        /// </summary>
        public NemzetkoziCimekEntity GetCim(long CimId)
        {
            return _nemzetkoziCimekRepo.SingleOrDefault(C => C.Id == CimId, x => x.Partner);
        }

        public IList<NemzetkoziPartnerEntity> SearchPartnerek_By_PartnerKod(String Partnerkod)
        {
            // Returns each partner whose code contains the text, with its addresses loaded.
            return _nemzetkoziPartnerRepo.Find(p => p.PartnerKod.Contains(Partnerkod), x => x.Cimek);
        }

        public NemzetkoziPartnerEntity GetPartner_By_PartnerKod(String Partnerkod)
        {
            // Exact code match; with FirstOrDefault, only one partner is returned even if several
            // share the code.
            return _nemzetkoziPartnerRepo.FirstOrDefault(p => p.PartnerKod == Partnerkod, x => x.Cimek);
        }


        public NemzetkoziPartnerEntity GetPartner_By_Nev_Email_Telefon_PartnerKod(String Nev, String Email, String Telefonszam, String PartnerKod)
        {
            // Uses the same four-field key that the save and update methods use to recognise a
            // partner, with addresses loaded.
            return _nemzetkoziPartnerRepo.SingleOrDefault(p => p.Nev == Nev && p.Email == Email && p.Telefonszam == Telefonszam && p.PartnerKod == PartnerKod, x => x.Cimek);
        }

        public NemzetkoziPartnerEntity GetPartner_By_Id(long pId)
        {
            // Looks up by Id with the partner's addresses loaded.
            return _nemzetkoziPartnerRepo.SingleOrDefault(p => p.Id == pId, x => x.Cimek);
        }

        //--------------------------------------------------------------
        //keresések
        //--------------------------------------------------------------    

        public IList<NemzetkoziCimekEntity> SearchCimek(String QueryString)
        {
            // An address matches when the text occurs in the partner's name, organisation name,
            // phone, fax or e-mail, or in the address's country code, settlement, street address
            // or postcode. Megnevezes, Megjegyzes and the partner code are not searched;
            // SearchCimekByPartnerKodContains covers the code.
            return _nemzetkoziCimekRepo.Find(c => c.Partner.Nev.Contains(QueryString) ||
                                                  c.Partner.SzervezetNev.Contains(QueryString) ||
                                                  c.Partner.Telefonszam.Contains(QueryString) ||
                                                  c.Partner.Fax.Contains(QueryString) ||
                                                  c.Partner.Email.Contains(QueryString) ||
                                                  c.OrszagKod.Contains(QueryString) ||
                                                  c.Telepules.Contains(QueryString) ||
                                                  c.Cim.Contains(QueryString) ||
                                                  c.Irsz.Contains(QueryString), x => x.Partner);
        }


        //--------------------------------------------------------------
        //lekérések
        //-------------------------------------------------------------- 
        public IList<NemzetkoziCimekEntity> GetAllCim()
        {
            // Partner is loaded for each address returned.
            return _nemzetkoziCimekRepo.GetAll(x => x.Partner);
        }

        public IList<NemzetkoziCimekEntity> SearchCimekByPartnerKodContains(string QueryString)
        {
            // Matches addresses whose partner's code contains the text, each with Partner loaded;
            // no other field is searched.
            return _nemzetkoziCimekRepo.Find(c => c.Partner.PartnerKod.Contains(QueryString), x => x.Partner);
        }


        public IList<NemzetkoziCimekEntity> GetCimek(long PartnerId, String KezbesitesModja)
        {
            // A request for "RA" or "HA" returns the partner's addresses of both modes; for
            // example, asking for "HA" also gives the "RA" rows. Any other mode is matched
            // exactly.
            switch (KezbesitesModja)
            {
                //ez nagyon csúnya, azt ugyanis nem lehetett megoldani, hogy a HA-ás dolgokat is megfelelően
                //beolvassuk ezért csúnyul belerakjuk azt az RA-ásakkal együtt azalso esetben
                case "RA":
                case "HA":
                    return _nemzetkoziCimekRepo.Find(c => c.PartnerId == PartnerId && (c.KezbesitesiMod == "HA" || c.KezbesitesiMod == "RA"));
                default:
                    // Addresses are returned without Partner loaded, unlike the search methods
                    // above.
                    return _nemzetkoziCimekRepo.Find(c => c.PartnerId == PartnerId && c.KezbesitesiMod == KezbesitesModja);
            }
        }

        //-----------------------------------------------------------
        //Funkcionális rutinok - nelehet igazán felhasználni.
        //-----------------------------------------------------------

        private NemzetkoziCimekEntity GetLetezoCim(long PartnerId, NemzetkoziCimekEntity nemzetkoziCimekEntity)
        {
            // An address of the given partner counts as existing when delivery mode, postcode,
            // settlement, street address and country code all match; Megnevezes and Megjegyzes are
            // ignored. GetLetezoCimId passes the entity's own PartnerId, while
            // SavePartnerEsCimadat passes the matched partner's Id.
            return _nemzetkoziCimekRepo.FirstOrDefault(C => C.PartnerId == PartnerId &&
                                                            C.KezbesitesiMod == nemzetkoziCimekEntity.KezbesitesiMod &&
                                                            C.Irsz == nemzetkoziCimekEntity.Irsz &&
                                                            C.Telepules == nemzetkoziCimekEntity.Telepules &&
                                                            C.Cim == nemzetkoziCimekEntity.Cim &&
                                                            C.OrszagKod == nemzetkoziCimekEntity.OrszagKod
                                                            );
        }

        /// <summary>
        /// Copies code, name, e-mail, phone, organisation name and fax from Mire onto Mit, and each
        /// Ugyfeladat only when its flag is set; the Id and addresses of Mit stay as they were.
        /// </summary>
        private void updatePartner(NemzetkoziPartnerEntity Mit, NemzetkoziPartnerEntity Mire, bool Ugyfeladat1Update, bool Ugyfeladat2Update)
        {
            Mit.PartnerKod = Mire.PartnerKod;
            Mit.Nev = Mire.Nev;
            Mit.SzervezetNev = Mire.SzervezetNev;
            Mit.Email = Mire.Email;
            Mit.Telefonszam = Mire.Telefonszam;
            Mit.Fax = Mire.Fax;

            if (Ugyfeladat1Update)
            {
                Mit.Ugyfeladat1 = Mire.Ugyfeladat1;
            }

            if (Ugyfeladat2Update)
            {
                Mit.Ugyfeladat2 = Mire.Ugyfeladat2;
            }
        }

        /// <summary>
        /// Copies every address field from Mire onto Mit except Id and the partner link, which the
        /// callers set themselves where needed.
        /// </summary>
        private void updateCim(NemzetkoziCimekEntity Mit, NemzetkoziCimekEntity Mire)
        {
            Mit.KezbesitesiMod = Mire.KezbesitesiMod;
            Mit.Irsz = Mire.Irsz;
            Mit.Telepules = Mire.Telepules;
            Mit.Cim = Mire.Cim;
            Mit.Megnevezes = Mire.Megnevezes;
            Mit.Megjegyzes = Mire.Megjegyzes;
            Mit.OrszagKod = Mire.OrszagKod;
        }

      



        /// <summary>
        /// Runs selectQuery and, for each row it returns, sets updateField in updateTable on the
        /// rows whose four key columns equal that row's name, e-mail, phone and code. selectQuery
        /// must therefore return a column named updateField plus PartnerNev, PartnerEmail,
        /// PartnerTelefonszam and PartnerPartnerKod, whatever table it reads. Table and field names
        /// go into the SQL text directly, while values are bound as parameters.
        /// </summary>
        private void ImportTempUpdateTable(AdatbazisManager ab, SQLiteConnection conn, SQLiteTransaction tran, String updateTable, String updateField, String selectQuery)
        {
           
            DataTable dtResult = ab.ExecuteStringQuery(selectQuery,conn, tran);

            String whereParameter;

            // The partners table names its key columns Nev, Email, Telefonszam and PartnerKod; any
            // other table name is given the staging table's Partner-prefixed columns. The name
            // check ignores case.
            if (updateTable.ToUpper() == "NEMZETKOZIPARTNEREK")
            {
                whereParameter = " Nev=? and Email=? and Telefonszam=? and PartnerKod=? ";
            }
            else
            {
                whereParameter = " PartnerNev=? and PartnerEmail=? and PartnerTelefonszam=? and PartnerPartnerKod=? ";
            }

            // The five "?" are bound by position in the order the parameters are added: the new
            // value first, then name, e-mail, phone and code, matching whereParameter. Example: a
            // result row with Ugyfeladat1 "X" and keys "N", "e", "t", "K" runs update ... set
            // Ugyfeladat1 = 'X' where Nev='N' and Email='e' and Telefonszam='t' and
            // PartnerKod='K'.
            SQLiteCommand cmd = new SQLiteCommand(String.Format("update {0} set {1} = ? where {2}", updateTable, updateField, whereParameter), conn, tran);
            cmd.Parameters.Add("@UpdateField", DbType.String);
            cmd.Parameters.Add("@PartnerNev", DbType.String);
            cmd.Parameters.Add("@PartnerEmail", DbType.String);
            cmd.Parameters.Add("@PartnerTelefonszam", DbType.String);
            cmd.Parameters.Add("@PartnerPartnerKod", DbType.String);

            // A key that matches no row updates nothing, and a key that matches several staging
            // rows updates them all. This is how a group result from the queries above reaches
            // every row of its group.
            foreach (DataRow dtRow in dtResult.Rows)
            {
                cmd.Parameters["@UpdateField"].Value = dtRow[updateField];
                cmd.Parameters["@PartnerNev"].Value = dtRow["PartnerNev"];
                cmd.Parameters["@PartnerEmail"].Value = dtRow["PartnerEmail"];
                cmd.Parameters["@PartnerTelefonszam"].Value = dtRow["PartnerTelefonszam"];
                cmd.Parameters["@PartnerPartnerKod"].Value = dtRow["PartnerPartnerKod"];

                cmd.ExecuteNonQuery();
            }
        }

        public void DeleteAllUgyfeladat()
        {
            // Clears both Ugyfeladat fields on every partner where either one is not empty. The
            // Select sets the values as a side effect, and ToList makes that happen for all
            // partners before the loop calls Update on each one.
            foreach (NemzetkoziPartnerEntity Partner in _nemzetkoziPartnerRepo.Find(p => (p.Ugyfeladat1 != String.Empty || p.Ugyfeladat2 != String.Empty)).Select(p => { p.Ugyfeladat1 = String.Empty; p.Ugyfeladat2 = String.Empty; return p; }).ToList())
            {
                _nemzetkoziPartnerRepo.Update(Partner);
            }
        }
    }
}
