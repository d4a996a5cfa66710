/*
 * Answers address lookups from cached repositories and replaces whole reference tables in the
 * SQLite store. Reload builds one CachedRepositoryBase per entity type, all on a single new
 * UnitOfWorkGlobalDb context, then derives two uppercase-keyed dictionaries from the cached
 * street-type and postcode rows. The lookup and search methods read those caches and dictionaries.
 * The Replace methods skip them: each opens its own connection to "Global.dat" and deletes a
 * table, then re-inserts the given rows in one transaction. The constructor runs Reload before
 * setting _shallReload, so only later Reload calls trigger reload() on the caches.
 */
namespace Cimiratkitolto.DataRepository
{
    using ClsStr1;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SQLite;
    using System.Linq;
    using System.Text.RegularExpressions;
    using Cimiratkitolto.Model;

    internal class CimadatokRepository : ICimadatokRepository
    {
        
        /// <summary>
        /// False while the constructor's own Reload call runs, because a bool field starts as
        /// false, and true from then on. So the first Reload only creates the caches, and every
        /// later Reload also calls reload() on each of them.
        /// </summary>
        private readonly bool _shallReload;

        /// <summary>
        /// Static, so the lock serializes Reload across every instance of this class. Only Reload
        /// takes it; the lookup methods read the fields without locking.
        /// </summary>
        private static readonly Object syncLock = new Object();

        private CachedRepositoryBase<CimadatokEntity> _cimekRepo;
        private CachedRepositoryBase<IdoablakEntity> _idoablakRepo;
        private CachedRepositoryBase<HulladekEntity> _hulladekRepo;
        private CachedRepositoryBase<OrszagEntity> _orszagRepo;
        private CachedRepositoryBase<ValutaEntity> _valutaRepo;
        /// <summary>
        /// Keyed by (uppercased settlement, postcode) and filled from _irszamRepo in Reload.
        /// IranyitoszamEsTelepulesLetezik and ErvenyesTelepules use it instead of scanning the
        /// cache.
        /// </summary>
        private MultiKeyDictionary<string, string, IrszamEntity> _irszamDict;
        private CachedRepositoryBase<IrszamEntity> _irszamRepo;
        /// <summary>
        /// Maps an uppercased street-type name to its stored spelling, so lookups ignore case but
        /// hand back the stored form. Reload rebuilds it from _jellegRepo.
        /// </summary>
        private Dictionary<string, string> _jellegDict;
        private CachedRepositoryBase<JellegEntity> _jellegRepo;
        private CachedRepositoryBase<sclsKorzetSzam> _korzetszamRepo;
        private CachedRepositoryBase<KozteruletEntity> _kozterRepo;

        /// <summary>
        /// Reload runs here while _shallReload is still false, so the caches are created but not
        /// told to reload(); only then is the flag set for later calls.
        /// </summary>
        public CimadatokRepository(IGlobalDbContextHandle ctx)
        {
            Reload(null);
            _shallReload = true;
        }

        /// <summary>
        /// Returns true when a row of the given type and postcode has a Megnevezes equal to
        /// PostanMaradoCim, ignoring case. For example ("1011", "Budapest", "posta 1", 3) is true
        /// if any type-3 row with Irszam "1011" is named "POSTA 1" in any case. The second query
        /// repeats the first one's three conditions and adds a settlement match. A null Megnevezes,
        /// Telepules or argument throws NullReferenceException at ToUpper.
        /// </summary>
        public bool IranyitoszamHozTartozoCimTipusLetezik(string Iranyitoszam, string Telepules, string PostanMaradoCim, int CimTipus)
        {
            if (_cimekRepo.FirstOrDefault(
                C => C.CimTipus == CimTipus
                && C.Irszam == Iranyitoszam
                && C.Megnevezes.ToUpper() == PostanMaradoCim.ToUpper()) == null)
            {
                if (_cimekRepo.FirstOrDefault(
                    C => C.CimTipus == CimTipus
                    && C.Irszam == Iranyitoszam
                    && C.Telepules.ToUpper() == Telepules.ToUpper()
                    && C.Megnevezes.ToUpper() == PostanMaradoCim.ToUpper()) == null)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Uppercases the settlement but matches the postcode exactly. On a hit the out value takes
        /// the settlement spelling stored in the entity, so "budapest"/"1011" can yield "Budapest".
        /// On a miss it stays "".
        /// </summary>
        public bool IranyitoszamEsTelepulesLetezik(string Iranyitoszam, string Telepules, out string JavitottTelepules)
        {
            JavitottTelepules = "";
            if (_irszamDict.ContainsKey(Telepules.ToUpper(), Iranyitoszam))
            {
                JavitottTelepules = _irszamDict[Telepules.ToUpper(), Iranyitoszam].Telepules;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Case-insensitive membership test. On a hit the out value is the stored spelling, so
        /// "UTCA" gives back whatever form was loaded. On a miss it is "".
        /// </summary>
        public  bool ErvenyesKozteruletJelleg(string KozteruletJelleg, out string JavitottKozteruletJelleg)
        {
            JavitottKozteruletJelleg = "";
            if (_jellegDict.ContainsKey(KozteruletJelleg.ToUpper()))
            {
                JavitottKozteruletJelleg = _jellegDict[KozteruletJelleg.ToUpper()];
                return true;
            }
            return false;
        }
        /// <summary>
        /// Passes only the uppercased settlement to the dictionary's one-argument ContainsKey, so
        /// the postcode plays no part.
        /// </summary>
        public bool ErvenyesTelepules(string telepules)
        {
            if (_irszamDict.ContainsKey(telepules.ToUpper()))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Orders strings by splitting them into text runs and digit runs, then comparing digit
        /// runs as numbers. For example "12. utca" and "2. utca" lose their spaces and split into
        /// ["", "12", ".utca"] and ["", "2", ".utca"]. The first difference is 12 against 2, so "2.
        /// utca" sorts first. The type parameter T plays no part in any comparison.
        /// </summary>
        public class NaturalSortComparer<T> : IComparer<string>, IDisposable
        {
            private readonly bool isAscending;
            /// <summary>
            /// Caches each string's split so repeated comparisons during a sort split it only once.
            /// It grows with every distinct string compared until Dispose clears it.
            /// </summary>
            private Dictionary<string, string[]> table = new Dictionary<string, string[]>();
            public NaturalSortComparer(bool inAscendingOrder = true)
            {
                this.isAscending = inAscendingOrder;
            }

            /// <summary>
            /// Equal references or equal contents return 0 at once, including when both are null. A
            /// single null argument throws at Replace.
            /// </summary>
            public int Compare(string x, string y)
            {
                //the same str
                if (x == y)
                {
                    return 0;
                }

                string[] x1, y1;
                if (!this.table.TryGetValue(x, out x1))
                {
                    // Spaces are removed before splitting, so "Fő utca" and "Főutca" give
                    // identical segments and compare as 0. Because the pattern has a capture
                    // group, Regex.Split keeps the digit runs as their own elements. A string that
                    // starts with digits gets an empty first element.
                    x1 = Regex.Split(x.Replace(" ", ""), "([0-9]+)");
                    table.Add(x, x1);
                }
                if (!this.table.TryGetValue(y, out y1))
                {
                    y1 = Regex.Split(y.Replace(" ", ""), "([0-9]+)");
                    table.Add(y, y1);
                }
                int returnVal = 0; 
                // Segments are compared pairwise, and the first pair that differs decides the
                // order. Equal pairs are skipped with plain string equality.
                for (int i = 0; i < x1.Length && i < y1.Length; i++)
                {
                    if (x1[i] != y1[i])
                    {

                        returnVal = PartCompare(x1[i], y1[i]);
                        return isAscending ? returnVal : -returnVal;
                    }
                }
                // Reached only when one split is a prefix of the other; then the string with more
                // segments orders first. For example "a1" splits to ["a", "1", ""] and "a" to
                // ["a"], so ascending order puts "a1" before "a".
                if (y1.Length > x1.Length)
                {
                    returnVal =  1;
                }
                else if (x1.Length > y1.Length)
                {
                    returnVal = -1;
                }
                else
                {
                    returnVal = 0;
                }
                return isAscending ? returnVal : -returnVal;
            }
            
            /// <summary>
            /// Compares numerically only when both segments parse as Int32; otherwise it uses
            /// culture-sensitive string.CompareTo. A digit run too large for Int32, such as
            /// "10000000000" against "9", fails TryParse and is compared as text.
            /// </summary>
            private static int PartCompare(string left, string right)
            {
                int x, y;
                if (!Int32.TryParse(left, out x))
                {
                    return left.CompareTo(right);
                }
                if (!Int32.TryParse(right, out y))
                {
                    return left.CompareTo(right);
                }
                return x.CompareTo(y);
            }

            /// <summary>
            /// After Dispose the table is null, so any later Compare call throws
            /// NullReferenceException at TryGetValue.
            /// </summary>
            public void Dispose()
            {
                table.Clear();
                table = null;
            }
}
        /// <summary>
        /// Three cases. A negative type with no postcode or settlement returns every row. No
        /// postcode or settlement but a type filters on the type alone. Otherwise the type must
        /// match and either the postcode is a case-sensitive substring of Irszam or the settlement
        /// is a case-insensitive substring of Telepules. For example (3, "10", null) returns type-3
        /// rows with Irszam "1011" or "2100".
        /// </summary>
        public IList<CimadatokEntity> SearchCimmadatokEntity(int CimadatTipus, string Iranyitoszam, string Telepules)
        {
            if (CimadatTipus < 0 && String.IsNullOrEmpty(Iranyitoszam) && String.IsNullOrEmpty(Telepules))
            {
                return _cimekRepo.GetAll();
            }
            else if (String.IsNullOrEmpty(Iranyitoszam) && String.IsNullOrEmpty(Telepules))
            {
                return (_cimekRepo.Find(c => c.CimTipus == CimadatTipus));
            }
            else
            {
                // A postcode substring OR a settlement substring matches. An argument that is null
                // or empty takes no part in the match.
                return (_cimekRepo.Find(c => (c.CimTipus == CimadatTipus)
                                     && (((!String.IsNullOrEmpty(Iranyitoszam) && c.Irszam.Contains(Iranyitoszam))
                                     || (!String.IsNullOrEmpty(Telepules) && c.Telepules.ToUpper().Contains(Telepules.ToUpper()))))));
            }
        }

        /// <summary>
        /// A fresh comparer per call means its split cache lives only for this one sort. Names come
        /// back in ascending natural order, so digit runs sort by value.
        /// </summary>
        public IList<JellegEntity> OsszesKozteruletJellegEntity()
        {
            return _jellegRepo.GetAll().OrderBy(j => j.Nev, new NaturalSortComparer<string>()).ToList();
        }

        /// <summary>
        /// ToList hands the caller a new list, so adding or removing items does not change what
        /// GetAll returned.
        /// </summary>
        public IList<KozteruletEntity> GetOsszesKozterulet()
        {
            return _kozterRepo.GetAll().ToList();
        }
        public IList<OrszagEntity> GetOsszesOrszag()
        {
            return _orszagRepo.GetAll().ToList();
        }

        /// <summary>
        /// Returns null unless a street name and at least one of postcode or settlement are given;
        /// the three null branches cover every other combination. A match needs the street name as
        /// a case-insensitive substring, plus either the postcode as a prefix of the linked
        /// settlement's Irsz or the settlement as a case-sensitive substring of its name. For
        /// example ("10", null, "fő") finds "Fő utca" rows whose settlement postcode starts with
        /// "10".
        /// </summary>
        public IList<KozteruletEntity> SearchKozteruletEntity(string Iranyitoszam, string Telepules, string Kozterulet)
        {
            if (String.IsNullOrEmpty(Kozterulet) && String.IsNullOrEmpty(Iranyitoszam) && String.IsNullOrEmpty(Telepules))
            {
                return null;
            }
            else if (!(String.IsNullOrEmpty(Kozterulet)) && String.IsNullOrEmpty(Iranyitoszam) && String.IsNullOrEmpty(Telepules))
            {
                return null;
            }
            else if (String.IsNullOrEmpty(Kozterulet) && (!(String.IsNullOrEmpty(Iranyitoszam)) || !(String.IsNullOrEmpty(Telepules))))
            {
                return null;
            }
            else
            {
                // Related settlement rows are loaded through the include selector. A postcode or
                // settlement that is null or empty takes no part in the match.
                return (_kozterRepo.Find(k => k.KozteruletNev.ToUpper().Contains(Kozterulet.ToUpper()) && ((!String.IsNullOrEmpty(Iranyitoszam) && k.Telepules.Irsz.StartsWith(Iranyitoszam)) || (!String.IsNullOrEmpty(Telepules) && k.Telepules.Telepules.Contains(Telepules))),x=>x.Telepules));
            }
        }

        /// <summary>
        /// Returns postcode/settlement pairs. The delivery modes "PM", "PP" and "CS" draw them from
        /// address rows of type 3, 4 and 5; any other mode, null included, reads the postcode
        /// table. In both sources the postcode filter is a prefix match and the settlement filter a
        /// case-insensitive substring match. An empty filter is left out.
        /// </summary>
        public IList<IrszamEntity> SearchIrszamEntity(string Iranyitoszam, string Telepules, string KezbesitesiMod)
        {
            int CimadatokValuesIn = 0;
            IList<IrszamEntity> ieIrszamEntity = null;
            IList<CimadatokEntity> ieCimadatokEntity = null;
            // These values are compared with CimadatokEntity.CimTipus, the same field
            // ListCimadatok filters with a cast enum.
            const int ciPontPontCim = 3;
            const int ciPontCim = 4;
            const int ciCsomagpont = 5;
            // Null and empty filters are turned into "" so the branches below need only one test
            // for "not given".
            if (String.IsNullOrEmpty(Iranyitoszam))
            {
                Iranyitoszam = "";
            }
            if (String.IsNullOrEmpty(Telepules))
            {
                Telepules = "";
            }
            switch (KezbesitesiMod)
            {
                case "PM": { CimadatokValuesIn = ciPontPontCim; break; }
                case "PP": { CimadatokValuesIn = ciPontCim; break; }
                case "CS": { CimadatokValuesIn = ciCsomagpont; break; }
                // The 0 for other modes never reaches a query, because those branches read
                // _irszamRepo and ignore CimadatokValuesIn.
                default: { CimadatokValuesIn = 0; break; }
            }

            // Four filter combinations times two sources. Exactly one of ieIrszamEntity and
            // ieCimadatokEntity gets a value, and that decides which return path runs below.
            if (Iranyitoszam == "")
            {
                if (Telepules == "")
                {
                    if (KezbesitesiMod == "PM" || KezbesitesiMod == "PP" || KezbesitesiMod == "CS")
                    {

                        ieCimadatokEntity = _cimekRepo.Find(c => c.CimTipus == CimadatokValuesIn).ToList();
                    }
                    else
                    {
                        ieIrszamEntity = _irszamRepo.GetAll();
                    }
                }
                else
                {
                    if (KezbesitesiMod == "PM" || KezbesitesiMod == "PP" || KezbesitesiMod == "CS")
                    {
                        ieCimadatokEntity = _cimekRepo.Find(c => c.Telepules.ToUpper().Contains(Telepules.ToUpper()) 
                                                                 && c.CimTipus == CimadatokValuesIn).ToList();
                    }
                    else
                    {
                        ieIrszamEntity = _irszamRepo.Find(c => c.Telepules.ToUpper().Contains(Telepules.ToUpper())).ToList();
                    }
                }
            }
            else
            {
                if (Telepules == "")
                {
                    if (KezbesitesiMod == "PM" || KezbesitesiMod == "PP" || KezbesitesiMod == "CS")
                    {
                        ieCimadatokEntity = _cimekRepo.Find(c => c.Irszam.StartsWith(Iranyitoszam)
                                                                 && c.CimTipus == CimadatokValuesIn).ToList();
                    }
                    else
                    {
                        ieIrszamEntity = _irszamRepo.Find(c => c.Irsz.StartsWith(Iranyitoszam)).ToList();
                    }
                }
                else
                {
                    if (KezbesitesiMod == "PM" || KezbesitesiMod == "PP" || KezbesitesiMod == "CS")
                    {
                        ieCimadatokEntity = _cimekRepo.Find(c => c.Telepules.ToUpper().Contains(Telepules.ToUpper())
                                                                 && c.Irszam.StartsWith(Iranyitoszam)
                                                                 && c.CimTipus == CimadatokValuesIn).ToList();
                    }
                    else
                    {
                        ieIrszamEntity = _irszamRepo.Find(c => c.Telepules.ToUpper().Contains(Telepules.ToUpper())
                                                               && c.Irsz.StartsWith(Iranyitoszam)).ToList();
                    }
                }
            }
            // The postcode-table branches already hold IrszamEntity rows and return them
            // unchanged.
            if (ieIrszamEntity != null)
            {
                return ieIrszamEntity;
            }
            #region Create Irszam rows from Cimadatok
            ieIrszamEntity = new List<IrszamEntity>();

            // Keeps one address row per distinct postcode: the first one in the order Find
            // returned. So a postcode shared by two settlements reports only the first
            // settlement's name. For example rows (1011, Budapest), (1011, Budapest) and (2100,
            // Gödöllő) yield two entities.
            var grouped = from c in ieCimadatokEntity
                          group c by c.Irszam into groups
                          select groups.First();

            foreach (CimadatokEntity ce in grouped)
            {
                IrszamEntity tmpIe = new IrszamEntity();
                tmpIe.Irsz = ce.Irszam;
                tmpIe.Telepules = ce.Telepules;
                ieIrszamEntity.Add(tmpIe);
            }
            #endregion

            return ieIrszamEntity.ToList();
        }

        public IList<IrszamEntity> Iranyitoszamok()
        {
            return _irszamRepo.GetAll();
        }

        /// <summary>
        /// The enum value is cast to int because CimTipus is compared as an integer.
        /// </summary>
        public IList<CimadatokEntity> ListCimadatok(CimadatokEntity.Tipus tipus)
        {
            return _cimekRepo.Find(c => c.CimTipus == (int) tipus);
        }

        /// <summary>
        /// Each row is passed to the address cache's Insert in list order. A null list throws
        /// NullReferenceException at ForEach. The Insert methods below behave the same for their
        /// own caches.
        /// </summary>
        public void InserCimadatok(List<CimadatokEntity> pCimadatok)
        {
            pCimadatok.ForEach(x => _cimekRepo.Insert(x));
        }

        public void InserIrszamok(List<IrszamEntity> pIrszamok)
        {
            pIrszamok.ForEach(x => _irszamRepo.Insert(x));
        }

        public void InserJellegek(List<JellegEntity> pJellegek)
        {
            pJellegek.ForEach(x => _jellegRepo.Insert(x));
        }

        public void InserKozteruletek(List<KozteruletEntity> pKozteruletek)
        {
            pKozteruletek.ForEach(x => _kozterRepo.Insert(x));
        }

        public void InserKorzetszamok(List<sclsKorzetSzam> pKorzetszamok)
        {
            pKorzetszamok.ForEach(x => _korzetszamRepo.Insert(x));
        }

        /// <summary>
        /// The settlement is compared case-insensitively and the postcode exactly. The first cached
        /// match is returned.
        /// </summary>
        public IrszamEntity GetIrszamEntityByIrszAndTelepules(string Iranyitoszam, string Telepules)
        {
            return _irszamRepo.FirstOrDefault(i => i.Telepules.ToUpper().Equals(Telepules.ToUpper()) && i.Irsz.Equals(Iranyitoszam));
        }

        public IrszamEntity GetIrszamEntityByIrsz(string Iranyitoszam)
        {
            return _irszamRepo.FirstOrDefault(i => i.Irsz.Equals(Iranyitoszam));
        }
        
        /// <summary>
        /// A null or empty list leaves the table as it is. The DELETE and every INSERT share one
        /// transaction, committed only after the last row, so the new rows appear together. The
        /// parameter names serve only as keys for setting each row's values in the loop.
        /// </summary>
        public void ReplaceIdoablakok(List<IdoablakEntity> idoablakok)
        {
            if ((idoablakok != null) && (idoablakok.Count > 0))
            {
                AdatbazisManager ab = new AdatbazisManager();
                using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
                {
                    conn.Open();
                
                    SQLiteTransaction tran = conn.BeginTransaction();
                    
                    ab.ExecSqlCeCommand("DELETE FROM Idoablakok", conn, tran);
                    String SqlCmd = @"INSERT INTO Idoablakok (soronkkezb,oraszam,intervallum,objectname) VALUES (?,?,?,?)";

                    SQLiteCommand cmd = new SQLiteCommand(SqlCmd, conn, tran);
                    cmd.Parameters.Add("@soronkkezb", DbType.String);
                    cmd.Parameters.Add("@oraszam", DbType.String);
                    cmd.Parameters.Add("@intervallum", DbType.String);
                    cmd.Parameters.Add("@objectname", DbType.String);

                    foreach (IdoablakEntity e in idoablakok)
                    {
                        cmd.Parameters["@soronkkezb"].Value = e.soronkkezb;
                        cmd.Parameters["@oraszam"].Value = e.oraszam;
                        cmd.Parameters["@intervallum"].Value = e.intervallum;
                        cmd.Parameters["@objectname"].Value = e.objectname;
                        cmd.ExecuteNonQuery();
                    }
                    tran.Commit();

                    conn.Close(); 
                }
            }
        }
        
        /// <summary>
        /// Same delete-then-insert pattern as ReplaceIdoablakok. Here the transaction sits in a
        /// using, so if an insert throws, disposing the uncommitted transaction rolls it back and
        /// the old rows stay.
        /// </summary>
        public void ReplaceHulladek(List<HulladekEntity> hulladekok)
        {
            if ((hulladekok != null) && (hulladekok.Count > 0))
            {
                AdatbazisManager ab = new AdatbazisManager();
                using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
                {
                    conn.Open();
                    using (SQLiteTransaction tran = conn.BeginTransaction())
                    {
                        ab.ExecSqlCeCommand("DELETE FROM Hulladekok", conn, tran);
                        String SqlCmd = @"INSERT INTO Hulladekok (objectname,ewckod,megnevezes,rovidnev) VALUES (?,?,?,?)";

                        SQLiteCommand cmd = new SQLiteCommand(SqlCmd, conn, tran);
                        cmd.Parameters.Add("@objectname", DbType.String);
                        cmd.Parameters.Add("@ewckod", DbType.String);
                        cmd.Parameters.Add("@megnevezes", DbType.String);
                        cmd.Parameters.Add("@rovidnev", DbType.String);

                        foreach (HulladekEntity e in hulladekok)
                        {
                            cmd.Parameters["@objectname"].Value = e.objectname;
                            cmd.Parameters["@ewckod"].Value = e.ewckod;
                            cmd.Parameters["@megnevezes"].Value = e.megnevezes;
                            cmd.Parameters["@rovidnev"].Value = e.rovidnev;
                            cmd.ExecuteNonQuery();
                        }
                        tran.Commit();
                    }
                    conn.Close(); 
                }
            }
        }
        
        /// <summary>
        /// Same pattern for countries. bShengeni is the only parameter bound as Boolean; all others
        /// are strings.
        /// </summary>
        public void ReplaceOrszag(List<OrszagEntity> orszagok)
        {
            if ((orszagok != null) && (orszagok.Count > 0))
            {
                AdatbazisManager ab = new AdatbazisManager();
                using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
                {
                    conn.Open();
                    using (SQLiteTransaction tran = conn.BeginTransaction())
                    {
                        ab.ExecSqlCeCommand("DELETE FROM Orszagok", conn, tran);
                        String SqlCmd = @"INSERT INTO Orszagok (objectname,sOrszId,sNev,sLevVszlt,sCsomVszlt,sEMSVszlt,sFaxVszlt,sTavVszlt,sHivoKod,bShengeni,sNevA) VALUES (?,?,?,?,?,?,?,?,?,?,?)";

                        SQLiteCommand cmd = new SQLiteCommand(SqlCmd, conn, tran);
                        cmd.Parameters.Add("@objectname", DbType.String);
                        cmd.Parameters.Add("@sOrszId", DbType.String);
                        cmd.Parameters.Add("@sNev", DbType.String);
                        cmd.Parameters.Add("@sLevVszlt", DbType.String);
                        cmd.Parameters.Add("@sCsomVszlt", DbType.String);
                        cmd.Parameters.Add("@sEMSVszlt", DbType.String);
                        cmd.Parameters.Add("@sFaxVszlt", DbType.String);
                        cmd.Parameters.Add("@sTavVszlt", DbType.String);
                        cmd.Parameters.Add("@sHivoKod", DbType.String);
                        cmd.Parameters.Add("@bShengeni", DbType.Boolean);
                        cmd.Parameters.Add("@sNevA", DbType.String);

                        foreach (OrszagEntity e in orszagok)
                        {
                            cmd.Parameters["@objectname"].Value = e.objectname;
                            cmd.Parameters["@sOrszId"].Value = e.sOrszId;
                            cmd.Parameters["@sNev"].Value = e.sNev;
                            cmd.Parameters["@sLevVszlt"].Value = e.sLevVszlt;
                            cmd.Parameters["@sCsomVszlt"].Value = e.sCsomVszlt;
                            cmd.Parameters["@sEMSVszlt"].Value = e.sEMSVszlt;
                            cmd.Parameters["@sFaxVszlt"].Value = e.sFaxVszlt;
                            cmd.Parameters["@sTavVszlt"].Value = e.sTavVszlt;
                            cmd.Parameters["@sHivoKod"].Value = e.sHivoKod;
                            cmd.Parameters["@bShengeni"].Value = e.bShengeni;
                            cmd.Parameters["@sNevA"].Value = e.sNevA;
                            cmd.ExecuteNonQuery();
                        }
                        tran.Commit();
                    }
                    conn.Close(); 
                }
            }
        }
        
        /// <summary>
        /// Same delete-then-insert pattern for currency rows, all bound as strings.
        /// </summary>
        public void ReplaceValuta(List<ValutaEntity> valutak)
        {
            if ((valutak != null) && (valutak.Count > 0))
            {
                AdatbazisManager ab = new AdatbazisManager();
                using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
                {
                    conn.Open();
                    using (SQLiteTransaction tran = conn.BeginTransaction())
                    {
                        ab.ExecSqlCeCommand("DELETE FROM Valutak", conn, tran);
                        String SqlCmd = @"INSERT INTO Valutak (objectname,sValutanemId,sNev,sTipus,sJel) VALUES (?,?,?,?,?)";

                        SQLiteCommand cmd = new SQLiteCommand(SqlCmd, conn, tran);
                        cmd.Parameters.Add("@objectname", DbType.String);
                        cmd.Parameters.Add("@sValutanemId", DbType.String);
                        cmd.Parameters.Add("@sNev", DbType.String);
                        cmd.Parameters.Add("@sTipus", DbType.String);
                        cmd.Parameters.Add("@sJel", DbType.String);

                        foreach (ValutaEntity e in valutak)
                        {
                            cmd.Parameters["@objectname"].Value = e.objectname;
                            cmd.Parameters["@sValutanemId"].Value = e.sValutanemId;
                            cmd.Parameters["@sNev"].Value = e.sNev;
                            cmd.Parameters["@sTipus"].Value = e.sTipus;
                            cmd.Parameters["@sJel"].Value = e.sJel;
                            cmd.ExecuteNonQuery();
                        }
                        tran.Commit();
                    }
                    conn.Close(); 
                }
            }
        }
        
        /// <summary>
        /// Same pattern for choice-list rows. No cache field in this class holds these rows, so
        /// Reload refreshes nothing for them.
        /// </summary>
        public void ReplaceValasztasok(List<ValasztasEntity> valasztasok)
        {
            if ((valasztasok != null) && (valasztasok.Count > 0))
            {
                AdatbazisManager ab = new AdatbazisManager();
                using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
                {
                    conn.Open();
                    using (SQLiteTransaction tran = conn.BeginTransaction())
                    {
                        ab.ExecSqlCeCommand("DELETE FROM Valasztasok", conn, tran);
                        String SqlCmd = @"INSERT INTO Valasztasok (sLista,sKod,sNev,sRovNev,sParam) VALUES (?,?,?,?,?)";

                        SQLiteCommand cmd = new SQLiteCommand(SqlCmd, conn, tran);
                        cmd.Parameters.Add("@sLista", DbType.String);
                        cmd.Parameters.Add("@sKod", DbType.String);
                        cmd.Parameters.Add("@sNev", DbType.String);
                        cmd.Parameters.Add("@sRovNev", DbType.String);
                        cmd.Parameters.Add("@sParam", DbType.String);

                        foreach (ValasztasEntity e in valasztasok)
                        {
                            cmd.Parameters["@sLista"].Value = e.sLista;
                            cmd.Parameters["@sKod"].Value = e.sKod;
                            cmd.Parameters["@sNev"].Value = e.sNev;
                            cmd.Parameters["@sRovNev"].Value = e.sRovNev;
                            cmd.Parameters["@sParam"].Value = e.sParam;
                            cmd.ExecuteNonQuery();
                        }
                        tran.Commit();
                    }
                    conn.Close(); 
                }
            }
        }

		/// <summary>
		/// Replaces every address row, whatever its type, in one transaction. The address cache and
		/// its derived lookups keep their current contents until Reload runs.
		/// </summary>
		public void ReplaceCimadatok(List<CimadatokEntity> cimadatok)
        {
            if ((cimadatok != null) && (cimadatok.Count > 0))
            {
                AdatbazisManager ab = new AdatbazisManager();
                using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
                {
                    conn.Open();
                
                    SQLiteTransaction tran = conn.BeginTransaction();
                    
                    ab.ExecSqlCeCommand("DELETE FROM Cimadatok", conn, tran);
                    String SqlCmd = @"INSERT INTO Cimadatok (Irszam,Telepules,Megnevezes,Leiras,CimTipus,Jelleg,Hazszam,KozteruletNev) VALUES (?,?,?,?,?,?,?,?)";

                    SQLiteCommand cmd = new SQLiteCommand(SqlCmd, conn, tran);
                    cmd.Parameters.Add("@Irszam", DbType.String);
                    cmd.Parameters.Add("@Telepules", DbType.String);
                    cmd.Parameters.Add("@Megnevezes", DbType.String);
                    cmd.Parameters.Add("@Leiras", DbType.String);
                    cmd.Parameters.Add("@CimTipus", DbType.String);
                    cmd.Parameters.Add("@Jelleg", DbType.String);
                    cmd.Parameters.Add("@Hazszam", DbType.String);
                    cmd.Parameters.Add("@KozteruletNev", DbType.String);

                    foreach (CimadatokEntity e in cimadatok)
                    {
                        cmd.Parameters["@Irszam"].Value = e.Irszam;
                        cmd.Parameters["@Telepules"].Value = e.Telepules;
                        cmd.Parameters["@Megnevezes"].Value = e.Megnevezes;
                        cmd.Parameters["@Leiras"].Value = e.Leiras;
                        cmd.Parameters["@CimTipus"].Value = e.CimTipus;
                        cmd.Parameters["@Jelleg"].Value = e.Jelleg;
                        cmd.Parameters["@Hazszam"].Value = e.Hazszam;
                        cmd.Parameters["@KozteruletNev"].Value = e.KozteruletNev;
                        cmd.ExecuteNonQuery();
                    }
                    tran.Commit();

                    conn.Close(); 
                }
            }
        } 

        /// <summary>
        /// Rebuilds streets and postcodes together so that each street's IrszamId points at a row
        /// of the new postcode table. It runs when either list has rows. Streets are first held in
        /// kozteruletek_temp by postcode and settlement text, then the postcode table may be
        /// replaced, and finally kozteruletek is refilled by joining the temp rows to irszam.
        /// </summary>
        public void ReplaceKozterEsIrsz(List<Kozterulet_tempPOCO> kozteruletek, List<IrszamEntity> irszamok)
        {
            if ((irszamok != null) && (irszamok.Count > 0) || ((kozteruletek != null) && (kozteruletek.Count > 0)))
            {
                AdatbazisManager ab = new AdatbazisManager();
                using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
                {
                    conn.Open();
                
                    SQLiteTransaction tran = conn.BeginTransaction();

                    ab.ExecSqlCeCommand("DELETE FROM kozteruletek_temp", conn, tran);

                    // With no street list, the current streets are copied into the temp table with
                    // their postcode and settlement text, found through the current irszamid. This
                    // must happen before irszam is deleted below, or the join would find no
                    // postcode rows.
                    if ((kozteruletek == null) || (kozteruletek.Count == 0))
                    {
                        ab.ExecSqlCeCommand(@"insert into kozteruletek_temp " +
                                            @" ([KozteruletNev], [Jelleg], [Irsz], [Telepules]) " +
                                            @" select t.[KozteruletNev], t.[Jelleg], i.Irsz, i.Telepules " +
                                            @" from [kozteruletek] t " +
                                            @" inner join irszam i on t.irszamid = i.id", conn, tran);
                    }
                    else
                    {
                        String SqlCmd = @"INSERT INTO kozteruletek_temp (KozteruletNev,Jelleg,Irsz,Telepules) VALUES (?,?,?,?)";
                        SQLiteCommand cmd = new SQLiteCommand(SqlCmd, conn, tran);
                        cmd.Parameters.Add("@KozteruletNev", DbType.String);
                        cmd.Parameters.Add("@Jelleg", DbType.String);
                        cmd.Parameters.Add("@Irszam", DbType.String);
                        cmd.Parameters.Add("@Telepules", DbType.String);

                        foreach (Kozterulet_tempPOCO e in kozteruletek)
                        {
                            cmd.Parameters["@KozteruletNev"].Value = e.KozteruletNev;
                            cmd.Parameters["@Jelleg"].Value = e.Jelleg;
                            cmd.Parameters["@Irszam"].Value = e.Irsz;
                            cmd.Parameters["@Telepules"].Value = e.Telepules;
                            cmd.ExecuteNonQuery();
                        }
                    }
                    // Postcode rows are replaced only when a list is given. Otherwise the existing
                    // irszam rows, and their Ids, stay for the join below.
                    if ((irszamok != null) && (irszamok.Count > 0))
                    {
                        ab.ExecSqlCeCommand("DELETE FROM irszam", conn, tran);

                        String SqlCmd1 = @"INSERT INTO irszam (telepules,irsz,szolg) values (?,?,?)";
                        SQLiteCommand cmd1 = new SQLiteCommand(SqlCmd1, conn, tran);
                        cmd1.Parameters.Add("@telepules", DbType.String);
                        cmd1.Parameters.Add("@irsz", DbType.String);
                        cmd1.Parameters.Add("@szolg", DbType.String);

                        foreach (IrszamEntity i in irszamok)
                        {
                            cmd1.Parameters["@telepules"].Value = i.Telepules;
                            cmd1.Parameters["@irsz"].Value = i.Irsz;
                            cmd1.Parameters["@szolg"].Value = i.Szolg;
                            cmd1.ExecuteNonQuery();
                        }
                    }

                    // The inner join drops any temp street whose (postcode, settlement) pair has
                    // no irszam row. For example, a street tied to (1011, Budapest) keeps its
                    // place only if the new postcode list contains that pair, and it then points
                    // at that row's Id.
                    ab.ExecSqlCeCommand(@"delete from kozteruletek ", conn, tran);

                    ab.ExecSqlCeCommand(@"insert into kozteruletek " +
                                        @" ([KozteruletNev], [Jelleg], [IrszamId]) " +
                                        @" select t.[KozteruletNev], t.[Jelleg], i.Id " +
                                        @"from [kozteruletek_temp] t " +
                                        @" inner join irszam i on t.irsz = i.irsz and t.telepules = i.telepules", conn, tran);

                    tran.Commit();

                    conn.Close(); 
                }
            }
        } 

        /// <summary>
        /// Delete-then-insert for street-type names. Rows loaded here reach _jellegDict only after
        /// the next Reload.
        /// </summary>
        public void ReplaceJellegek(List<JellegEntity> jellegek)
        {
            if ((jellegek != null) && (jellegek.Count > 0))
            {
                AdatbazisManager ab = new AdatbazisManager();
                using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
                {
                    conn.Open();
                
                    SQLiteTransaction tran = conn.BeginTransaction();
                    
                    ab.ExecSqlCeCommand("DELETE FROM Jellegek", conn, tran);
                    String SqlCmd = @"INSERT INTO Jellegek (Nev) VALUES (?)";

                    SQLiteCommand cmd = new SQLiteCommand(SqlCmd, conn, tran);
                    cmd.Parameters.Add("@Nev", DbType.String);

                    foreach (JellegEntity e in jellegek)
                    {
                        cmd.Parameters["@Nev"].Value = e.Nev;
                        cmd.ExecuteNonQuery();
                    }
                    tran.Commit();

                    conn.Close(); 
                }
            }
        } 

        /// <summary>
        /// Same pattern; lHossz is bound as Int32 and sKorzet as a string.
        /// </summary>
        public void ReplaceKorzetszamok(List<sclsKorzetSzam> korzetSzamok)
        {
            if ((korzetSzamok != null) && (korzetSzamok.Count > 0))
            {
                AdatbazisManager ab = new AdatbazisManager();
                using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
                {
                    conn.Open();
                
                    SQLiteTransaction tran = conn.BeginTransaction();
                    
                    ab.ExecSqlCeCommand("DELETE FROM sclsKorzetSzam", conn, tran);
                    String SqlCmd = @"INSERT INTO sclsKorzetSzam (sKorzet,lHossz) VALUES (?,?)";

                    SQLiteCommand cmd = new SQLiteCommand(SqlCmd, conn, tran);
                    cmd.Parameters.Add("@sKorzet", DbType.String);
                    cmd.Parameters.Add("@lHossz", DbType.Int32);

                    foreach (sclsKorzetSzam e in korzetSzamok)
                    {
                        cmd.Parameters["@sKorzet"].Value = e.sKorzet;
                        cmd.Parameters["@lHossz"].Value = e.lHossz;
                        cmd.ExecuteNonQuery();
                    }
                    tran.Commit();

                    conn.Close(); 
                }
            }
        }

        /// <summary>
        /// Runs one DELETE through ExecSqlCeCommand without a transaction argument. The cache
        /// fields and dictionaries are not touched here; the other Delete methods follow the same
        /// shape for their tables.
        /// </summary>
        public void DeleteCimadatok()
        {
            AdatbazisManager ab = new AdatbazisManager();
            using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
            {
                ab.ExecSqlCeCommand("DELETE FROM Cimadatok", conn);
            }
        }

        public void DeleteIrszamok()
        {
            AdatbazisManager ab = new AdatbazisManager();
            using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
            {
                ab.ExecSqlCeCommand("DELETE FROM Irszam", conn);
            }
        }

        public void DeleteJellegek()
        {
            AdatbazisManager ab = new AdatbazisManager();
            using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
            {
                ab.ExecSqlCeCommand("DELETE FROM Jellegek", conn);
            }
        }

        public void DeleteKozteruletek()
        {
            AdatbazisManager ab = new AdatbazisManager();
            using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
            {
                ab.ExecSqlCeCommand("DELETE FROM Kozteruletek", conn);
            }
        }

        public void DeleteKorzetszamok()
        {
            AdatbazisManager ab = new AdatbazisManager();
            using (SQLiteConnection conn = ab.GetConnection("Global.dat"))
            {
                ab.ExecSqlCeCommand("DELETE FROM sclsKorzetSzam", conn);
            }
        }
        /// <summary>
        /// Builds every cache on one new UnitOfWorkGlobalDb context; the _ctx argument is not read.
        /// Each cache gets a factory lambda capturing that shared context. Under the static lock
        /// the fields are replaced, reloaded when _shallReload is set, and the two dictionaries are
        /// rebuilt from the new caches.
        /// </summary>
        public void Reload(IGlobalDbContextHandle _ctx)
        {
            lock (syncLock)
            {
                var globalCtxBase = new UnitOfWorkGlobalDb();
                var ctx = globalCtxBase._ctx;

                _cimekRepo = new CachedRepositoryBase<CimadatokEntity>(() => new GlobalRepositoryBase<CimadatokEntity>(ctx));
                _idoablakRepo = new CachedRepositoryBase<IdoablakEntity>(() => new GlobalRepositoryBase<IdoablakEntity>(ctx));
                _hulladekRepo = new CachedRepositoryBase<HulladekEntity>(() => new GlobalRepositoryBase<HulladekEntity>(ctx));
                _orszagRepo = new CachedRepositoryBase<OrszagEntity>(() => new GlobalRepositoryBase<OrszagEntity>(ctx));
                _valutaRepo = new CachedRepositoryBase<ValutaEntity>(() => new GlobalRepositoryBase<ValutaEntity>(ctx));
                _jellegRepo = new CachedRepositoryBase<JellegEntity>(() => new GlobalRepositoryBase<JellegEntity>(ctx));
                _kozterRepo = new CachedRepositoryBase<KozteruletEntity>(() => new GlobalRepositoryBase<KozteruletEntity>(ctx));
                _irszamRepo = new CachedRepositoryBase<IrszamEntity>(() => new GlobalRepositoryBase<IrszamEntity>(ctx));
                _korzetszamRepo = new CachedRepositoryBase<sclsKorzetSzam>(() => new GlobalRepositoryBase<sclsKorzetSzam>(ctx));

                // False only during the constructor's call, so at startup the caches are created
                // without reload().
                if (_shallReload)
                {
                    _cimekRepo.reload();
                    _jellegRepo.reload();
                    _kozterRepo.reload();
                    _irszamRepo.reload();
                    _korzetszamRepo.reload();
                    _idoablakRepo.reload();
                    _hulladekRepo.reload();
                    _orszagRepo.reload();
                    _valutaRepo.reload();
                }

                _jellegDict = new Dictionary<string, string>();
                foreach (JellegEntity j in _jellegRepo.GetAll())
                {
                    // Dictionary.Add throws ArgumentException if two names differ only in case,
                    // since both map to the same uppercased key.
                    _jellegDict.Add(j.Nev.ToUpper(), j.Nev);
                }
                _irszamDict = new MultiKeyDictionary<string, string, IrszamEntity>();
                
                foreach (IrszamEntity i in _irszamRepo.GetAll())
                {
                    // One entry per (uppercased settlement, postcode) pair, holding the whole
                    // entity so lookups can return its stored Telepules spelling.
                    _irszamDict.Add(i.Telepules.ToUpper(), i.Irsz, i);
                }
            }
        }

        /// <summary>
        /// Frissíti a megadott táblához tartozó 'Id' meződ a megadott kifejezés alapján.
        /// </summary>
        /// <param name="updateTable">Frissítendő tábla</param>
        /// <param name="updateField">Frissítendő mező</param>
        /// <param name="selectQuery">Select, ami a frissítés alapját jelenti, Id-val kell kezdődnie.</param>
        private void TempUpdateTableById(AdatbazisManager ab, SQLiteConnection conn, SQLiteTransaction tran, 
                                         String updateTable, String updateField, String selectQuery)
        {
                // selectQuery must yield columns named "Id" and the same name as updateField,
                // because each row is read through r["Id"] and r[updateField] below.
                var kozterTempUpdateData = ab.ExecuteStringQuery(selectQuery, conn, tran);

                // Table and field names are put into the SQL text by String.Format. Only the new
                // value and the Id go in as parameters, so updateTable "irszam" with updateField
                // "Szolg" gives "update irszam set Szolg = ? where id = ?".
                string sqlCmd = String.Format(@"update {0} set {1} = ? where id = ?",
                                              updateTable,
                                              updateField);

                SQLiteCommand cmd = new SQLiteCommand(sqlCmd, conn, tran);

                cmd.Parameters.Add("@UpdateField", DbType.String); // pl. Jelleg
                cmd.Parameters.Add("@Id", DbType.Int64);

                // One UPDATE runs per selected row, inside the caller's transaction, so the
                // caller's Commit decides whether any of them persist.
                foreach (DataRow r in kozterTempUpdateData.Rows)
                {
                    cmd.Parameters["@UpdateField"].Value = r[updateField];
                    cmd.Parameters["@Id"].Value = r["Id"];
                    cmd.ExecuteNonQuery();
                }
        }
	}
}
