/*
 * Reads and writes partner and address records in a local SQLite database. Two generic
 * repositories built on one shared context handle do the lookups and stage single-record changes,
 * while bulk deletes and the import run raw SQLite commands in their own transaction on the
 * current user's data file. A partner is matched by the four-field key of name, email, phone and
 * partner code. An address is matched by field equality, and which fields count depends on the
 * method and, in GetLetezoCim, on the delivery mode. The import first fills a temporary table,
 * evens out its values, then merges it into partners and addresses.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.Model;
using System.Data;
using System.Data.SQLite;
using System.Data.Common;
using ClsStr1;
using System.Data.Entity;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Partner and address data access; each public method either queries through the repositories
    /// or writes straight to the database file with ADO.NET.
    /// </summary>
    class PartnerAdatokRepository : IPartnerAdatokRepository
    {
        /// <summary>
        /// Both repositories are created from the same context handle passed to the constructor, so
        /// changes made through one can be seen by the other.
        /// </summary>
        readonly LocalRepositoryBase<CimekEntity> _cimekRepo;
        readonly LocalRepositoryBase<PartnerEntity> _partnerRepo;
        /// <summary>
        /// Holds the query built by Cimadatok2 and is only assigned there.
        /// </summary>
        IQueryable<CimekEntity> _c;
        ILocalDbContextHandle _ctx;
        /// <summary>
        /// Separate context created by Cimadatok2 on its own connection; it is not tied to _ctx.
        /// </summary>
        LocalDataContext _db;

        public PartnerAdatokRepository(ILocalDbContextHandle ctx)
        {
            this._ctx = ctx;
            this._cimekRepo = new LocalRepositoryBase<CimekEntity>(ctx);
            this._partnerRepo = new LocalRepositoryBase<PartnerEntity>(ctx);
        }
        /// <summary>
        /// Returns only addresses that have a partner; the second lambda names the Partner
        /// navigation for the repository call.
        /// </summary>
        public IList<CimekEntity> Cimadatok()
        {
            IList<CimekEntity> ret = _cimekRepo.Find(c => c.Partner != null, c => c.Partner);

            return ret;
        }
        /// <summary>
        /// Builds a new context on a fresh SQLite connection and returns the query without running
        /// it. Enumeration therefore happens against _db, not the shared handle, and each call
        /// replaces both _db and _c.
        /// </summary>
        public IQueryable<CimekEntity> Cimadatok2()
        {
            // Get the factory
            DbProviderFactory factory = DbProviderFactories.GetFactory("System.Data.SQLite");

            // Create the connection
            DbConnection conn = factory.CreateConnection();
            // The file name comes from configuration, not from the current user's data file used
            // by the raw SQL methods below.
            conn.ConnectionString = string.Format("Data Source={0}", Config.Database.LocalDbFileName);
            _db = new LocalDataContext(conn);


            _c = _db.Set<CimekEntity>().Include(x => x.Partner).OrderBy(x => x.Id);
            return _c;
        }

        /// <summary>
        /// Compares the edited partner and address with the stored ones and reports through the out
        /// flags whether each differs. It also reports whether the four-field key is still free for
        /// a new partner. It only reads; nothing is written.
        /// </summary>
        public void ModositottPartnerVagyCimadat(PartnerEntity PartnerEntity, CimekEntity CimekEntity, out bool PartnerEntityModositva, out bool CimekEntityModositva, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate, out bool CanSaveAsNewPartner)
        {
            PartnerEntityModositva = false;
            CimekEntityModositva = false;

            // Strips "+36" wherever it appears in the string, not just at the start.
            Func<string, string> RemoveCountryCode = k => k.Replace("+36", "");

            // Two nulls are equal and one null is unequal; otherwise both are compared after
            // stripping, so "+3612345" and "12345" count as the same phone number.
            Func<string, string, bool> Comparer = (t1, t2) => (t1 != null && t2 != null) ? RemoveCountryCode(t1) == RemoveCountryCode(t2) : (t1 == null) && (t2 == null);
            
            
            // A stored partner matches either by Id or by the full four-field key. An unsaved
            // entity can therefore still be found through its key.
            PartnerEntity pa = this._partnerRepo.FirstOrDefault(p => p.Id == PartnerEntity.Id || ((p.Nev.Equals(PartnerEntity.Nev) && p.Telefonszam == PartnerEntity.Telefonszam && p.Email == PartnerEntity.Email) && p.PartnerKod == PartnerEntity.PartnerKod));
            // True only when no stored partner has the same four-field key, whatever its Id.
            CanSaveAsNewPartner = this._partnerRepo.FirstOrDefault(p => p.Nev.Equals(PartnerEntity.Nev) && p.Telefonszam == PartnerEntity.Telefonszam && p.Email == PartnerEntity.Email && p.PartnerKod == PartnerEntity.PartnerKod) == null ? true : false;

            
            
            if (pa != null)
            {
                // Customer data fields only count when their update flag is set. The phone uses
                // Comparer, so a change of the "+36" prefix alone does not mark the partner
                // modified. If pa is null, the flag stays false.
                if (pa.Email != PartnerEntity.Email || pa.Nev != PartnerEntity.Nev || pa.PartnerKod != PartnerEntity.PartnerKod || pa.SzervezetNev != PartnerEntity.SzervezetNev || (!Comparer(pa.Telefonszam, PartnerEntity.Telefonszam)) || ((Ugyfeladat1Update && pa.Ugyfeladat1 != PartnerEntity.Ugyfeladat1) || (Ugyfeladat2Update && pa.Ugyfeladat2 != PartnerEntity.Ugyfeladat2)))
                    PartnerEntityModositva = true;
            }

            // The address is matched by Id only. An address whose Id is not stored leaves
            // CimekEntityModositva false.
            CimekEntity ca = this._cimekRepo.FirstOrDefault(C => C.Id == CimekEntity.Id);

            if (ca != null)
            {
                if (ca.Hazszam != CimekEntity.Hazszam || ca.Irsz != CimekEntity.Irsz || ca.Jelleg != CimekEntity.Jelleg || ca.KezbesitesiMod != CimekEntity.KezbesitesiMod || ca.KozteruletNev != CimekEntity.KozteruletNev || ca.Megnevezes != CimekEntity.Megnevezes || ca.Telepules != CimekEntity.Telepules || (CimadatMegjegyzesUpdate && ca.Megjegyzes != CimekEntity.Megjegyzes))
                {
                    //Más a cím vagy a megjegyzés
                    //Ha a módosított adatokkal létezik másik cím a partnerhez, akkor ezt a címet update-(.. nem kell mást csinálni) 
                    //különben hozzáadjuk a módosított adatokkal a partnerhez (CimekEntityModositva mindkét eseteben true)
                    ca = this._cimekRepo.FirstOrDefault(c => c.PartnerId == CimekEntity.PartnerId && c.Id != CimekEntity.Id && c.Hazszam == CimekEntity.Hazszam && c.Irsz == CimekEntity.Irsz && c.Jelleg == CimekEntity.Jelleg && c.KezbesitesiMod == CimekEntity.KezbesitesiMod && c.KozteruletNev == CimekEntity.KozteruletNev && c.Megnevezes == CimekEntity.Megnevezes && c.Telepules == CimekEntity.Telepules);
                    // The lookup above searches only the partner's other addresses and ignores
                    // Megjegyzes. An identical other address of this partner therefore leaves
                    // CimekEntityModositva false.
                    if (ca == null) //nincs ilyen cím 
                    {
                        CimekEntityModositva = true;
                    }
                }
            }


        }

        /// <summary>
        /// Looks for an existing address of the entity's own PartnerId. It returns 0 when there is
        /// no match, which includes every delivery mode that GetLetezoCim does not handle.
        /// </summary>
        public long GetLetezoCimId(CimekEntity CimekEntity)
        {
            CimekEntity ca;
            ca = GetLetezoCim(CimekEntity.PartnerId, CimekEntity);
            if (ca == null) return 0;
            else return ca.Id;
        }





        /// <summary>
        /// Saves a partner and address coming from the screen. If no stored partner has the
        /// four-field key, both are inserted. Otherwise the stored partner's code and customer data
        /// are refreshed, and the address is added only when GetLetezoCim finds no equal one.
        /// </summary>
        public void SavePartnerEsCimadat(PartnerEntity PartnerEntity, CimekEntity CimekEntity, bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate)
        {
            // Matching ignores Id, so an edited partner whose key changed is treated as new.
            PartnerEntity pa = this._partnerRepo.FirstOrDefault(p => p.Nev == PartnerEntity.Nev && p.Email == PartnerEntity.Email && p.Telefonszam == PartnerEntity.Telefonszam && p.PartnerKod == PartnerEntity.PartnerKod);
            if (pa == null)
            {
                // When another partner already holds the code, the new partner is inserted with an
                // empty code. For example, inserting code "P1" while a differently named partner
                // has "P1" stores "".
                if (this._partnerRepo.FirstOrDefault(P=>P.PartnerKod == PartnerEntity.PartnerKod) != null)
                    //más pk-jú partner már van a beszúrandó pk-val
                    PartnerEntity.PartnerKod = "";
                //insert
                if (!Ugyfeladat1Update) PartnerEntity.Ugyfeladat1 = string.Empty;
                // On insert, a customer data field without its update flag is stored as empty
                // rather than taken from the entity.
                if (!Ugyfeladat2Update) PartnerEntity.Ugyfeladat2 = string.Empty;
                this._partnerRepo.Insert(PartnerEntity);
                // The address is linked through the navigation property because the new partner's
                // Id is not known yet.
                CimekEntity.Partner = PartnerEntity;
                this._cimekRepo.Insert(CimekEntity);
            }
            else //update
            {
                //a talált partner kódja üres lesz (kivétel az, ha a képernyőn mindkettő egyezik)
                PartnerEntity pc = this._partnerRepo.FirstOrDefault(P => P.PartnerKod == PartnerEntity.PartnerKod);
                // The found partner takes the code when no partner, or only itself, holds it.
                if ((pc == null) || ((pc != null) && pc.Id == pa.Id))
                    pa.PartnerKod = PartnerEntity.PartnerKod;
                //...ha más a beszúrandó PK-ja, akkor a beszúrandó kód üresen marad.
                if ((pc != null) && (pc.Id != pa.Id))
                    PartnerEntity.PartnerKod = "";
                //ez a kód nem tartozhat másik partnerhez egyébként Exceptiont kapnánk

                if (Ugyfeladat1Update) pa.Ugyfeladat1 = PartnerEntity.Ugyfeladat1;
                // The remaining found-partner fields such as Fax and SzervezetNev are left as
                // stored.
                if (Ugyfeladat2Update) pa.Ugyfeladat2 = PartnerEntity.Ugyfeladat2;

                // The address is checked against the found partner's Id, not the one carried by
                // CimekEntity. A match adds nothing and changes none of the stored address fields.
                CimekEntity cc = GetLetezoCim(pa.Id, CimekEntity);
                if (cc == null)
                {
                    // Re-points the incoming address to the found partner before inserting it.
                    CimekEntity.PartnerId = pa.Id;
                    _cimekRepo.Insert(CimekEntity);
                    //helyere beillesztjük a címet
                }


            }
        }



        /// <summary>
        /// Updates the partner with the given Id and its address. If the edited key equals another
        /// stored partner, that partner is kept and filled instead, and the method returns early.
        /// Otherwise the partner is overwritten and the address with the given Id is updated or
        /// added.
        /// </summary>
        public void UpdatePartnerEsCimadat(PartnerEntity PartnerEntity, CimekEntity CimekEntity, bool Ugyfeladat1Update, bool Ugyfeladat2Update)
        {
            PartnerEntity pa = this._partnerRepo.SingleOrDefault(P => P.Id == PartnerEntity.Id);
            // Does nothing when the Id is not stored.
            if (pa == null)
                return;
            PartnerEntity azonosPartnerEntity = this._partnerRepo.SingleOrDefault(p => p.Nev == PartnerEntity.Nev && p.Email == PartnerEntity.Email && p.Telefonszam == PartnerEntity.Telefonszam && p.PartnerKod == PartnerEntity.PartnerKod);
            // Another partner already has the edited four-field key. It absorbs Fax, SzervezetNev
            // and the flagged customer data, while the partner with PartnerEntity.Id is left
            // unchanged.
            if (azonosPartnerEntity != null && azonosPartnerEntity.Id != PartnerEntity.Id)
            {
                pa = azonosPartnerEntity; //Az azonosítandó lesz megőrizve
                pa.Fax = PartnerEntity.Fax;
                pa.SzervezetNev = PartnerEntity.SzervezetNev;
                if (Ugyfeladat1Update) pa.Ugyfeladat1 = PartnerEntity.Ugyfeladat1;
                if (Ugyfeladat2Update) pa.Ugyfeladat2 = PartnerEntity.Ugyfeladat2;

                //Módosulhat a telepítendő cím
                CimekEntity ca = this._cimekRepo.FirstOrDefault(c => c.PartnerId == azonosPartnerEntity.Id && c.Irsz == CimekEntity.Irsz && c.Telepules == CimekEntity.Telepules && c.KozteruletNev == CimekEntity.KozteruletNev && c.Jelleg == CimekEntity.Jelleg && c.Hazszam == CimekEntity.Hazszam && c.KezbesitesiMod == CimekEntity.KezbesitesiMod && c.Megjegyzes == CimekEntity.Megjegyzes);
                if (ca == null)
                {
                    // A copy is inserted, so the caller's CimekEntity itself is not attached here.
                    ca = new CimekEntity();
                    updateCim(ca, CimekEntity);
                    ca.Partner = pa;
                    this._cimekRepo.Insert(ca);
                }
                else
                {
                    ca.Megjegyzes = CimekEntity.Megjegyzes;
                }
                // Returning here skips the Id-based address update below.
                return;
            }
            else
            {
                //Partnert Update
                updatePartner(pa, PartnerEntity, Ugyfeladat1Update, Ugyfeladat2Update);
            }
            //Címet updateljük vagy beszúrjuk - most is végére kell illeszteni.
            CimekEntity ca1 = this._cimekRepo.FirstOrDefault(C => C.Id == CimekEntity.Id,c=>c.Partner);
            if (ca1 != null)
            {
                updateCim(ca1, CimekEntity);
                ca1.Partner = pa;
            }
            else
            {
                // No address with this Id exists, so it is added subject to AddCimadat's duplicate
                // check.
                AddCimadat(CimekEntity);
            }



        }

        /// <summary>
        /// Inserts the address unless the same partner already has one with equal house number,
        /// postcode and Jelleg. Town and street are not compared, so two addresses differing only
        /// in Telepules count as the same and the second is skipped.
        /// </summary>
        public void AddCimadat(CimekEntity Cim)
        {
            CimekEntity c = _cimekRepo.FirstOrDefault(ce => ce.PartnerId == Cim.PartnerId && ce.Hazszam == Cim.Hazszam && ce.Irsz == Cim.Irsz && ce.Jelleg == Cim.Jelleg);
            if (c == null) 
                _cimekRepo.Insert(Cim); //ha nincs ilyen cím akkor beszúrjuk
        }


        /// <summary>
        /// Overwrites every listed field, including both customer data fields, with no update
        /// flags; an unknown Id is ignored.
        /// </summary>
        public void UpdatePartner(PartnerEntity Partner)
        {
            PartnerEntity p = _partnerRepo.SingleOrDefault(pa => pa.Id == Partner.Id);
            if (p != null)
            {
                p.Nev = Partner.Nev;
                p.Email = Partner.Email;
                p.Telefonszam = Partner.Telefonszam;
                p.Fax = Partner.Fax;
                p.SzervezetNev = Partner.SzervezetNev;
                p.Ugyfeladat1 = Partner.Ugyfeladat1;
                p.Ugyfeladat2 = Partner.Ugyfeladat2;
                p.PartnerKod = Partner.PartnerKod;
            }
        }

        /// <summary>
        /// Copies all address fields, delivery mode included, onto the stored address with the same
        /// Id; an unknown Id is ignored.
        /// </summary>
        public void UpdateCim(CimekEntity Cim)
        {
            CimekEntity c = _cimekRepo.SingleOrDefault(C => C.Id == Cim.Id);
            if (c != null)
            {
                c.Irsz = Cim.Irsz;
                c.Telepules = Cim.Telepules;
                c.KozteruletNev = Cim.KozteruletNev;
                c.Jelleg = Cim.Jelleg;
                c.Hazszam = Cim.Hazszam;
                c.KezbesitesiMod = Cim.KezbesitesiMod;
                c.Megnevezes = Cim.Megnevezes;
                c.Megjegyzes = Cim.Megjegyzes;
            }
        }

        /// <summary>
        /// Deletes the partner's addresses first and then the partner.
        /// </summary>
        public void DeletePartner(PartnerEntity Partner)
        {
            PartnerEntity p = _partnerRepo.SingleOrDefault(P => P.Id == Partner.Id);
            if (p != null)
            {
                // The loop ends only when Cimek is empty, so it depends on each Delete removing
                // the address from the partner's Cimek collection.
                while (p.Cimek.Count > 0)
                {
                    _cimekRepo.Delete(p.Cimek.FirstOrDefault());
                }
                _partnerRepo.Delete(p);
            }
        }


        /// <summary>
        /// Deletes the listed addresses by Id with raw SQL on the current user's data file, outside
        /// the repositories. A null or empty list does nothing.
        /// </summary>
        public void DeleteCimekEntites(List<CimekEntity> CimekEntities)
        {
            if (CimekEntities != null && CimekEntities.Count >0)
            {
                AdatbazisManager AdatbazisManager = new AdatbazisManager();
                using (SQLiteConnection conn = AdatbazisManager.GetConnection(FelhasznaloEntity.AktualisFelhasznalo.AdatFajl))
                {
                    conn.Open();
                    SQLiteTransaction tran = conn.BeginTransaction();
                    // One command is prepared and reused for every Id within the same transaction.
                    SQLiteCommand command = new SQLiteCommand("DELETE FROM Cimek where id = ?", conn, tran);
                    // The placeholder is positional, so the parameter name only serves as a key
                    // for setting Value.
                    command.Parameters.Add("@Id", DbType.Int64);
                    foreach (CimekEntity cimek in CimekEntities)
                    {
                        command.Parameters["@Id"].Value = cimek.Id;
                        command.ExecuteNonQuery();
                    }
                    // The deletes become permanent together at commit; an exception before this
                    // leaves them uncommitted.
                    tran.Commit();
                    conn.Close();
                }
            }
        }
        /// <summary>
        /// Removes every partner that has no address row, in one transaction on the current user's
        /// data file.
        /// </summary>
        public void DeleteCimekNelkuliPartnerEntites()
        {

            AdatbazisManager AdatbazisManager = new AdatbazisManager();
            using (SQLiteConnection conn = AdatbazisManager.GetConnection(FelhasznaloEntity.AktualisFelhasznalo.AdatFajl))
            {
                conn.Open();
                SQLiteTransaction tran = conn.BeginTransaction();
                // The Ids are read first inside the transaction, then deleted one by one with a
                // reused command.
                DataTable dt = AdatbazisManager.ExecuteStringQuery("select Id from partnerek p1 where not exists(select 1 from cimek c1 where p1.id = c1.PartnerId)", conn, tran);

                SQLiteCommand command = new SQLiteCommand("DELETE FROM partnerek where id = ?", conn, tran);
                command.Parameters.Add("@Id", DbType.Int64);
                foreach (DataRow dr in dt.Rows)
                {
                    command.Parameters["@Id"].Value = dr["Id"];
                    command.ExecuteNonQuery();
                }
                tran.Commit();
                conn.Close();
            }
        }






        /// <summary>
        /// Bulk import: rows are written to Partner_import_temp, and customer data is evened out
        /// per four-field key. Missing partners are inserted, the temp rows get their partner Id,
        /// and addresses not yet stored are inserted. Everything after clearing the temp table runs
        /// in one transaction.
        /// </summary>
        public void ImportPartnerekEsCimek(List<PartnerImportItemPOCO> importPartnerTetelek)
        {
            AdatbazisManager AdatbazisManager = new AdatbazisManager();
            using (SQLiteConnection conn = AdatbazisManager.GetConnection(FelhasznaloEntity.AktualisFelhasznalo.AdatFajl))
            {
                // A null or empty list does nothing; the connection is created but never opened.
                if (importPartnerTetelek != null && importPartnerTetelek.Count > 0)
                {

                    conn.Open();
                    //clean temp table
                    AdatbazisManager.ExecSqlCeCommand("DELETE FROM Partner_import_temp", conn);

                    SQLiteTransaction tran = conn.BeginTransaction();

                    // Fourteen columns and fourteen placeholders; the parameters below are added
                    // in the same order because binding is positional.
                    SQLiteCommand command = new SQLiteCommand("INSERT INTO [Partner_import_temp] ([PartnerNev],[PartnerEmail],[PartnerTelefonszam],[PartnerUgyfeladat1],[PartnerUgyfeladat2],[PartnerPartnerKod],[Irsz],[Telepules],[KozteruletNev],[Jelleg],[Hazszam],[KezbesitesiMod],[Megnevezes],[Megjegyzes]) " +
                        " VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", conn, tran);

                    command.Parameters.Add("@PartnerNev", DbType.String);
                    command.Parameters.Add("@PartnerEmail", DbType.String);
                    command.Parameters.Add("@PartnerTelefonszam", DbType.String);
                    command.Parameters.Add("@PartnerUgyfeladat1", DbType.String);
                    command.Parameters.Add("@PartnerUgyfeladat2", DbType.String);
                    command.Parameters.Add("@PartnerPartnerKod", DbType.String);

                    command.Parameters.Add("@Irsz", DbType.String);
                    command.Parameters.Add("@Telepules", DbType.String);
                    command.Parameters.Add("@KozteruletNev", DbType.String);
                    command.Parameters.Add("@Jelleg", DbType.String);
                    command.Parameters.Add("@Hazszam", DbType.String);
                    command.Parameters.Add("@KezbesitesiMod", DbType.String);
                    command.Parameters.Add("@Megnevezes", DbType.String);
                    command.Parameters.Add("@Megjegyzes", DbType.String);

                    // Each item becomes one temp row; the same prepared command is reused.
                    foreach (PartnerImportItemPOCO item in importPartnerTetelek)
                    {
                        command.Parameters["@PartnerNev"].Value = item.PartnerNev;
                        command.Parameters["@PartnerEmail"].Value = item.Email;
                        command.Parameters["@PartnerTelefonszam"].Value = item.Telefonszam;
                        command.Parameters["@PartnerUgyfeladat1"].Value = item.Ugyfeladat1;
                        command.Parameters["@PartnerUgyfeladat2"].Value = item.Ugyfeladat2;
                        command.Parameters["@PartnerPartnerKod"].Value = item.Partnerkod;

                        command.Parameters["@Irsz"].Value = item.Iranyitoszam;
                        command.Parameters["@Telepules"].Value = item.Telepules;
                        command.Parameters["@KozteruletNev"].Value = item.KozteruletNev;
                        command.Parameters["@Jelleg"].Value = item.KozteruletJelleg;
                        command.Parameters["@Hazszam"].Value = item.Hazszam;
                        command.Parameters["@KezbesitesiMod"].Value = item.KezbesitesiMod;
                        command.Parameters["@Megnevezes"].Value = item.TelvoTia;
                        command.Parameters["@Megjegyzes"].Value = item.Megjegyzes;

                        command.ExecuteNonQuery();
                    }

                    // For a key that occurs more than once, every temp row of it gets the largest
                    // PartnerUgyfeladat1. Rows with "" and "X" both become "X", so the later
                    // distinct insert produces one partner rather than two.
                    ImportTempUpdateTable(AdatbazisManager, conn, tran, "Partner_import_temp", "PartnerUgyfeladat1", "select max(PartnerUgyfeladat1) as PartnerUgyfeladat1, PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod " +
                            " from Partner_import_temp group by PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod having count(*) > 1");
                    // Same evening out for PartnerUgyfeladat2; these temp-table steps must run
                    // before the partner insert.
                    ImportTempUpdateTable(AdatbazisManager, conn, tran, "Partner_import_temp", "PartnerUgyfeladat2", "select max(PartnerUgyfeladat2) as PartnerUgyfeladat2, PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod " +
                            " from Partner_import_temp group by PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod having count(*) > 1");
                    // Stored partners whose key appears in the import take the largest non-empty
                    // imported Ugyfeladat1; an empty imported value never clears a stored one.
                    ImportTempUpdateTable(AdatbazisManager, conn, tran, "Partnerek", "Ugyfeladat1", "select max(PartnerUgyfeladat1) as Ugyfeladat1, PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod " +
                        " from Partner_import_temp i1 where PartnerUgyfeladat1 != '' " +
                        "and exists (select 1 from Partnerek p1 where " +
                        //és azonosak a partnerkódok
            " i1.[PartnerNev] = p1.Nev and i1.[PartnerEmail]=p1.Email and i1.[PartnerTelefonszam]=p1.Telefonszam and i1.[PartnerPartnerKod]=p1.PartnerKod) " +
                        " group by PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod");
                    // Same for Ugyfeladat2. Afterwards, partners whose key is missing are inserted
                    // from distinct temp rows. PartnerId is then copied back into the temp table
                    // by key, using column aliases that ImportTempUpdateTable expects. Finally,
                    // addresses are grouped per partner and field set with the smallest
                    // Megjegyzes, and inserted when no stored address matches, Megjegyzes
                    // excluded.
                    ImportTempUpdateTable(AdatbazisManager, conn, tran, "Partnerek", "Ugyfeladat2", "select max(PartnerUgyfeladat2) as Ugyfeladat2, PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod " +
                        " from Partner_import_temp i1 where PartnerUgyfeladat2 != '' " +
                        "and exists (select 1 from Partnerek p1 where " + 
                        " i1.[PartnerNev] = p1.Nev and i1.[PartnerEmail]=p1.Email and i1.[PartnerTelefonszam]=p1.Telefonszam and i1.[PartnerPartnerKod]=p1.PartnerKod) " +
                        " group by PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerPartnerKod");

                    //Insert Partner
                    AdatbazisManager.ExecSqlCeCommand("insert into Partnerek ([Nev],[Email],[Telefonszam],[Ugyfeladat1],[Ugyfeladat2],[PartnerKod]) " +
                        " select distinct [PartnerNev], [PartnerEmail], [PartnerTelefonszam], [PartnerUgyfeladat1], [PartnerUgyfeladat2], [PartnerPartnerKod] " +
                        " from Partner_import_temp i1 where not exists(select 1 from Partnerek p1 where " +
                        " i1.[PartnerNev] = p1.Nev and i1.[PartnerEmail]=p1.Email and i1.[PartnerTelefonszam]=p1.Telefonszam and " +
                        " i1.[PartnerPartnerKod]=p1.PartnerKod) ", conn, tran);
                    //Set partner id
                    ImportTempUpdateTable(AdatbazisManager, conn, tran, "Partner_import_temp", "PartnerId", "select [Id] as PartnerId, Nev as PartnerNev, Email as PartnerEmail, Telefonszam as PartnerTelefonszam, PartnerKod as PartnerPartnerKod " +
                        " from Partnerek p1 where exists(select 1 from Partner_import_temp i1 where " +
                        " i1.[PartnerNev] = p1.Nev and i1.[PartnerEmail]=p1.Email and i1.[PartnerTelefonszam]=p1.Telefonszam and " +
                        " i1.[PartnerPartnerKod]=p1.PartnerKod)");

                    //Insert Cim
                    AdatbazisManager.ExecSqlCeCommand("INSERT INTO [Cimek] " +
                        " ([Irsz],[Telepules],[KozteruletNev],[Jelleg],[Hazszam],[PartnerId],[KezbesitesiMod],[Megnevezes],[Megjegyzes]) " +
                        " select [Irsz],[Telepules],[KozteruletNev],[Jelleg],[Hazszam],[PartnerId],[KezbesitesiMod],[Megnevezes],min([Megjegyzes]) " +
                        " from Partner_import_temp i1 " +
                        " where not exists(select 1 from Cimek c1 where " +
                        " c1.[Irsz]=i1.[Irsz] and c1.[Telepules]=i1.[Telepules] and c1.[KozteruletNev] = i1.[KozteruletNev] and c1.[Jelleg] = i1.[Jelleg] and " +
                        " c1.[Hazszam] = i1.[Hazszam] and c1.[PartnerId]=i1.[PartnerId] and c1.[KezbesitesiMod]=i1.[KezbesitesiMod] and c1.[Megnevezes]=i1.[Megnevezes]) " +
                        " group by [Irsz],[Telepules],[KozteruletNev],[Jelleg],[Hazszam],[PartnerId],[KezbesitesiMod],[Megnevezes] ", conn, tran);

                    // One commit covers the customer data updates and both inserts; the temp rows
                    // stay until the next import clears them.
                    tran.Commit();
                    conn.Close();
                }
            }
        }
        /// <summary>
        /// Loads the address with its Partner; for a missing Id the repository's SingleOrDefault
        /// result is returned as is.
        /// </summary>
        public CimekEntity GetCim(long CimId)
        {
            return this._cimekRepo.SingleOrDefault(c => c.Id == CimId, x => x.Partner);
        }

        /// <summary>
        /// Substring match on the partner code, with the partner's addresses named as the second
        /// argument.
        /// </summary>
        public IList<PartnerEntity> SearchPartnerek_By_PartnerKod(string Partnerkod)
        {
            return this._partnerRepo.Find(p => p.PartnerKod.Contains(Partnerkod), x => x.Cimek);
        }

        public PartnerEntity GetPartner_By_PartnerKod(string Partnerkod)
        {
            // Exact code match; if several partners share the code, the repository's
            // FirstOrDefault picks one of them.
            return this._partnerRepo.FirstOrDefault(p => p.PartnerKod == Partnerkod, x => x.Cimek);
        }

        public PartnerEntity GetPartner_By_Nev_Email_Telefon_PartnerKod(string Nev, string Email, string Telefonszam, string PartnerKod)
        {
            // Exact match on all four key fields, the same key the import and save methods use.
            return this._partnerRepo.SingleOrDefault(p => p.Nev == Nev && p.Email==Email && p.Telefonszam==Telefonszam && p.PartnerKod==PartnerKod, x => x.Cimek);
        }

        public PartnerEntity GetPartner_By_Id(long pId)
        {
            return this._partnerRepo.SingleOrDefault(p => p.Id == pId, x => x.Cimek);
        }


        /// <summary>
        /// Substring search over the partner's name, phone and email and the address's town,
        /// postcode, street, Jelleg and house number. Megnevezes and Megjegyzes are not searched.
        /// </summary>
        public IList<CimekEntity> SearchCimek(string QueryString)
        {
            IList<CimekEntity> ret = this._cimekRepo.Find(c => c.Partner.Nev.Contains(QueryString) || c.Partner.Telefonszam.Contains(QueryString)
                || c.Partner.Email.Contains(QueryString) || c.Telepules.Contains(QueryString) || c.Irsz.Contains(QueryString) || c.KozteruletNev.Contains(QueryString)
                || c.Jelleg.Contains(QueryString) || c.Hazszam.Contains(QueryString), c => c.Partner);
            return ret;
        }

        public IList<CimekEntity> GetAllCim()
        {
            return this._cimekRepo.GetAll(c => c.Partner);
        }

        public IList<CimekEntity> SearchCimekByPartnerKodContains(string QueryString)
        {
            IList<CimekEntity> ret = this._cimekRepo.Find(c => c.Partner.PartnerKod.Contains(QueryString), c => c.Partner);
            return ret;
        }

        /// <summary>
        /// "HA" and "RA" form one group, so asking for either returns addresses with both modes.
        /// Any other value matches only itself.
        /// </summary>
        public IList<CimekEntity> GetCimek(long PartnerId, string KezbesitesModja)
        {
            switch (KezbesitesModja)
            {
                case "HA":
                case "RA":
                    return this._cimekRepo.Find(c => c.PartnerId == PartnerId && (c.KezbesitesiMod == "HA" || c.KezbesitesiMod == "RA"));
                default:
                    return this._cimekRepo.Find(c => c.PartnerId == PartnerId && c.KezbesitesiMod == KezbesitesModja);
            }
        }

        /// <summary>
        /// Finds an equal address of the given partner, with the mode always required to match
        /// exactly. "HA" and "RA" compare postcode, town, street, Jelleg and house number. "PM",
        /// "CS" and "PP" compare postcode, town and Megnevezes instead. Every other mode returns
        /// null without a query.
        /// </summary>
        private CimekEntity GetLetezoCim(long PartnerId, CimekEntity CimekEntity)
        {
            CimekEntity c = null;
            switch (CimekEntity.KezbesitesiMod)
            {
                case "HA":
                case "RA":
                    c = this._cimekRepo.FirstOrDefault(C => C.PartnerId == PartnerId && C.KezbesitesiMod == CimekEntity.KezbesitesiMod && C.Irsz == CimekEntity.Irsz && C.Hazszam == CimekEntity.Hazszam && C.Telepules == CimekEntity.Telepules && C.KozteruletNev == CimekEntity.KozteruletNev && C.Jelleg == CimekEntity.Jelleg);
                    break;
                case "PM":
                case "CS":
                case "PP":
                    c = this._cimekRepo.FirstOrDefault(C => C.PartnerId == PartnerId && C.KezbesitesiMod == CimekEntity.KezbesitesiMod && C.Irsz == CimekEntity.Irsz && C.Telepules == CimekEntity.Telepules && C.Megnevezes == CimekEntity.Megnevezes);
                    break;
                default:
                    break;
            }
            return c;
        }

        /// <summary>
        /// Copies the edited partner fields from Mire onto the tracked Mit; customer data is copied
        /// only when its flag is set.
        /// </summary>
        private void updatePartner(PartnerEntity Mit, PartnerEntity Mire, bool Ugyfeladat1Update, bool Ugyfeladat2Update)
        {
            Mit.PartnerKod = Mire.PartnerKod;
            Mit.Nev = Mire.Nev;
            Mit.Email = Mire.Email;
            Mit.Telefonszam = Mire.Telefonszam;
            Mit.Fax = Mire.Fax;
            Mit.SzervezetNev = Mire.SzervezetNev;
            if (Ugyfeladat1Update) Mit.Ugyfeladat1 = Mire.Ugyfeladat1;
            if (Ugyfeladat2Update) Mit.Ugyfeladat2 = Mire.Ugyfeladat2;
        }

        /// <summary>
        /// Copies every address field except Id and the partner link from Mire onto Mit.
        /// </summary>
        private void updateCim(CimekEntity Mit, CimekEntity Mire)
        {
            Mit.KezbesitesiMod = Mire.KezbesitesiMod;
            Mit.Irsz = Mire.Irsz;
            Mit.Telepules = Mire.Telepules;
            Mit.KozteruletNev = Mire.KozteruletNev;
            Mit.Jelleg = Mire.Jelleg;
            Mit.Hazszam = Mire.Hazszam;
            Mit.Megnevezes = Mire.Megnevezes;
            Mit.Megjegyzes = Mire.Megjegyzes;
        }


        /// <summary>
        /// Runs selectQuery, then for each result row sets UpdateField in updateTable on the rows
        /// with the same four-field key. The query must return a column named UpdateField plus the
        /// aliases PartnerNev, PartnerEmail, PartnerTelefonszam and PartnerPartnerKod, whichever
        /// table is updated.
        /// </summary>
        private void ImportTempUpdateTable(AdatbazisManager ab, SQLiteConnection conn, SQLiteTransaction tran, string updateTable, string UpdateField, string selectQuery)
        {
            DataTable t = ab.ExecuteStringQuery(selectQuery, conn, tran);

            // The key columns depend on the table name compared case-insensitively. For example,
            // ("Partnerek", "Ugyfeladat1") gives "update Partnerek set Ugyfeladat1 = ? where Nev=?
            // and Email=? and Telefonszam=? and PartnerKod=?". Since SQL "=" is never true for
            // NULL, rows with a null key field are not updated.
            SQLiteCommand command = new SQLiteCommand(string.Format("update {0} set {1} = ? where {2}", updateTable, UpdateField, updateTable.ToUpper() == "PARTNEREK" ? " Nev=? and Email=? and Telefonszam=? and PartnerKod=? " : " PartnerNev=? and PartnerEmail=? and PartnerTelefonszam=? and PartnerPartnerKod=? "), conn, tran);

            // Added in the same order as the placeholders: value first, then the four key parts.
            command.Parameters.Add("@UpdateField", DbType.String);
            command.Parameters.Add("@PartnerNev", DbType.String);
            command.Parameters.Add("@PartnerEmail", DbType.String);
            command.Parameters.Add("@PartnerTelefonszam", DbType.String);
            command.Parameters.Add("@PartnerPartnerKod", DbType.String);

            foreach (DataRow row in t.Rows)
            {
                command.Parameters["@UpdateField"].Value = row[UpdateField];
                command.Parameters["@PartnerNev"].Value = row["PartnerNev"];
                command.Parameters["@PartnerEmail"].Value = row["PartnerEmail"];
                command.Parameters["@PartnerTelefonszam"].Value = row["PartnerTelefonszam"];
                command.Parameters["@PartnerPartnerKod"].Value = row["PartnerPartnerKod"];
                command.ExecuteNonQuery();
            }

        }

        /// <summary>
        /// Empties both customer data fields on every partner that has either one set, and passes
        /// each partner to Update.
        /// </summary>
        public void DeleteAllUgyfeladat()
        {
            // The Select sets the fields lazily, as the foreach below enumerates it, so each
            // partner is cleared just before its Update call.
            IEnumerable<PartnerEntity> partnerek = this._partnerRepo.Find(p=>p.Ugyfeladat1 != string.Empty || p.Ugyfeladat2 != string.Empty).Select(p => { p.Ugyfeladat1 = string.Empty; p.Ugyfeladat2 = string.Empty; return p; });
            foreach (PartnerEntity pa in partnerek)
            {
                this._partnerRepo.Update(pa);
            }
        }
    }
}
