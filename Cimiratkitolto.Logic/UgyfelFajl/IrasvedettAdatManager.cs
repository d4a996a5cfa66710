/*
 * Turns one parsed customer-file XML document, held for the object's whole lifetime, into entities
 * for a per-customer local database and a shared global database. The local path runs through
 * LoadLocalData, which gathers master-data versions with GetTorzsAdatVerziok, replaces bank
 * accounts and stores a load record; ErvennyesegKezeles then adjusts validity windows on such a
 * record's versions. The global path runs through LoadGlobalData, which, under a lock, replaces
 * each global table unless a newer copy is already recorded. The VanUjabbMarBetoltve overloads
 * make that decision by comparing this document's production date with the last stored load record
 * and, for local files, also by file name. Every reader queries the same XmlDocument without
 * changing it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using Cimiratkitolto.Logic.Download;
using Cimiratkitolto.Logic.Common;
using ClsStr1;

using System.Globalization;
using System.Reflection;

namespace Cimiratkitolto.Logic.UgyfelFajl
{
    public class IrasvedettAdatManager
    {
        /// <summary>
        /// The parsed customer file that every reader method queries. It is set once in the
        /// constructor and is never null afterwards.
        /// </summary>
        private readonly XmlDocument _ugyfelFileXmlDocument;
        /// <summary>
        /// Upper bound, inclusive, that ParseDateTime enforces on every date read from the
        /// document.
        /// </summary>
        private readonly DateTime _sqlceMaxDate = new DateTime(9999, 12, 31);
        /// <summary>
        /// Lower bound, inclusive, for parsed dates. A date before it makes ParseDateTime throw.
        /// </summary>
        private readonly DateTime _sqlceMinDate = new DateTime(1754, 1, 1);
        /// <summary>
        /// The en-US number format, so a '.' decimal point is accepted whatever the machine culture
        /// is. Only the double and decimal branches of SetObjectPropertysFromNode use it.
        /// </summary>
        private static readonly NumberFormatInfo _numberFormat = new CultureInfo("en-US").NumberFormat;
        /// <summary>
        /// Serialises LoadGlobalData across threads that share this instance, so two global loads
        /// cannot interleave their replace, commit and reload steps.
        /// </summary>
        private readonly object _globalLock = new object();

        #region Properties

        /// <summary>
        /// The minimum program version named in the customer file, trimmed. When the file gives
        /// none, it falls back to the running application's version, so after construction it holds
        /// whatever Application.Current.Verzio gives.
        /// </summary>
        public string min_cik_verzio { get; private set; }

        #endregion

        #region Constructors
        /// <summary>
        /// Rejects a null document up front, because every later method dereferences it without
        /// checking. It then reads ugyfelfajl/min_cik_verzio. That path is absolute from the
        /// document node, so the root element must be named ugyfelfajl for the value to be found.
        /// </summary>
        public IrasvedettAdatManager(XmlDocument ugyfelFileAllomany)
        {
            if (ugyfelFileAllomany == null)
            {
                throw new ArgumentNullException("ugyfelFileAllomany");
            }
            _ugyfelFileXmlDocument = ugyfelFileAllomany;

            XmlNode min_cik_verzio_node = _ugyfelFileXmlDocument.SelectSingleNode("ugyfelfajl/min_cik_verzio");
            if (min_cik_verzio_node != null)
            {
                this.min_cik_verzio = min_cik_verzio_node.InnerText.Trim();
            }
            // A missing node and a node holding only whitespace both end up here, because Trim
            // turns whitespace into an empty string. The fallback is logged at info level.
            if (string.IsNullOrEmpty(this.min_cik_verzio))
            {
                Logolas.Instance.Info("min_cik_verzio nincs kitöltve!");
                this.min_cik_verzio = Application.Current.Verzio.Trim();
            }
        }
        #endregion

        #region Ugyfel loader methods

        /// <summary>
        /// Builds the user from ugyfelfajl/ugyfel_adat and returns null when that element is
        /// absent. Each child element is optional, and a missing one leaves its property at the
        /// entity's default.
        /// </summary>
        public FelhasznaloEntity GetFelhasznalo()
        {
            XmlNode ugyfelNode = _ugyfelFileXmlDocument.SelectSingleNode("ugyfelfajl/ugyfel_adat");

            if (ugyfelNode != null)
            {
                var felhasznalo = new FelhasznaloEntity();

                XmlNode ugyfelAzonNode = ugyfelNode.SelectSingleNode("ugyfel_azon");
                if (ugyfelAzonNode != null)
                {
                    felhasznalo.Azonosito = ugyfelAzonNode.InnerText;
                }

                XmlNode ugyfelAktivaciosKodNode = ugyfelNode.SelectSingleNode("aktivacios_kod");
                if (ugyfelAktivaciosKodNode != null)
                {
                    felhasznalo.AktivaciosKod = ugyfelAktivaciosKodNode.InnerText;
                }

                XmlNode ugyfelNevNode = ugyfelNode.SelectSingleNode("ugyfel_nev");
                if (ugyfelNevNode != null)
                {
                    felhasznalo.FelhasznaloNev = ugyfelNevNode.InnerText;
                }

                XmlNode ugyfelKulfoldiAdoNode = ugyfelNode.SelectSingleNode("kulfadoalany");
                if (ugyfelKulfoldiAdoNode != null)
                {
                    // Only the exact text "1" counts as a foreign taxpayer. "true", " 1" or "01"
                    // all give false.
                    felhasznalo.KulfoldiAdoAlany = ugyfelKulfoldiAdoNode.InnerText.Equals("1");
                }

                XmlNode ugyfelKodNode = ugyfelNode.SelectSingleNode("ugyfelkod");
                if (ugyfelKodNode != null)
                {
                    felhasznalo.UgyfelKod = ugyfelKodNode.InnerText;
                }

                // The data file name comes from the identifier. For example, Azonosito "12345"
                // gives "12345.dat". When ugyfel_azon is missing, the identifier stays at its
                // default and the name is just ".dat".
                felhasznalo.AdatFajl = string.Format("{0}.dat", felhasznalo.Azonosito);
                felhasznalo.Jelszo = "<data-file-password>";
                return felhasznalo;
            }
            return null;
        }

        /// <summary>
        /// Rebuilds local reference data from the document: the bank accounts are replaced and the
        /// range records are appended. Everything is written in a single Commit at the end, so a
        /// failure before that point leaves the store as it was.
        /// </summary>
        public void LoadOldIrData(UnitOfWorkLocalDb localCtx)
        {
            IList<SzamlaszamEntity> oldSzamlaszamok = localCtx.SzamlaszamRepo.ListSzamlaszamok().ToList();

            // bankszamlaszamok
            {
                // The accounts are cleared before re-adding, so the document's list becomes the
                // complete set. An empty bankszamla_szamok section therefore leaves no accounts.
                localCtx.SzamlaszamRepo.ClearSzamlaszamok();
                IList<SzamlaszamEntity> szamlaszamok = GetSzamlaszamok();
                foreach (var szamlaszam in szamlaszamok)
                {
                    localCtx.SzamlaszamRepo.Add(szamlaszam);
                }
            }

            // ragszam tartomanyok
            {
                // Ranges are only added, never cleared. Running this twice on the same document
                // adds each range twice. GetRagszamok throws when a kezdo or zaro value is shorter
                // than 7 characters.
                foreach (var ragszam in GetRagszamok())
                {
                    localCtx.Ragszamok.Add(ragszam);
                }
            }
            localCtx.Commit();
        }

        /// <summary>
        /// Gives the document's production date from the root's eloallitas_datuma child. When that
        /// child is missing, it falls back to today's date at midnight if no path is given, or to
        /// the file's last write time if a path is given. A malformed date throws through
        /// ParseDateTime.
        /// </summary>
        private DateTime readEloallitasDatuma(string path = null)
        {
            XmlNode ugyfelFileElBozisLetrehozDatum = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("eloallitas_datuma");
            if (ugyfelFileElBozisLetrehozDatum == null)
            {
                if (string.IsNullOrEmpty(path))
                {
                    return System.DateTime.Now.Date;
                }
                // Local time of the last write. The time of day is kept here, unlike the midnight
                // value used for the no-path fallback.
                return File.GetLastWriteTime(path);
            }
            return ParseDateTime(ugyfelFileElBozisLetrehozDatum);
        }

        /// <summary>
        /// Entry point for a path. A CIK_ or MCIK_ file name is checked both under its own name and
        /// under its counterpart name, and the result is true if either check says newer data is
        /// already loaded. Any other name is checked against the global store, using the bare file
        /// name as the lookup key.
        /// </summary>
        public bool VanUjabbMarBetoltve(string allomanyEleresiutvonala)
        {
            string strFileName = System.IO.Path.GetFileName(allomanyEleresiutvonala);
            if (strFileName != null &&
              (strFileName.StartsWith("CIK_") ||
              strFileName.StartsWith("MCIK_")))
            {
                string sCIK;
                string sMCIK;
                // LoadLocalData stores an MCIK_ file under its CIK_ name. A name lookup for an
                // MCIK_ file can therefore only match through the CIK_ form, which is why both
                // forms are built. For example, "C:\d\MCIK_7.xml" is also checked as
                // "C:\d\CIK_7.xml".
                if (strFileName.StartsWith("CIK_"))
                {
                    sCIK = allomanyEleresiutvonala;
                    sMCIK = allomanyEleresiutvonala.Replace("CIK_", "MCIK_");
                }
                else
                {
                    sCIK = allomanyEleresiutvonala;
                    sMCIK = allomanyEleresiutvonala.Replace("MCIK_", "CIK_");
                }
                // Each check opens its own new local unit of work. Neither is disposed here.
                bool BBelso = this.VanUjabbMarBetoltve(sCIK, new UnitOfWorkLocalDb());
                bool BHomerekl = this.VanUjabbMarBetoltve(sMCIK, new UnitOfWorkLocalDb());
                return BBelso || BHomerekl;
            }
            else
                return this.VanUjabbMarBetoltve(Path.GetFileName(allomanyEleresiutvonala), allomanyEleresiutvonala, new UnitOfWorkGlobalDb());
        }
        /// <summary>
        /// Decides for a local CIK_ or MCIK_ file whether it should be skipped. The answer is true
        /// when a load record with exactly this file name exists, or when the last local load
        /// record was produced strictly later than this document.
        /// </summary>
        public bool VanUjabbMarBetoltve(string allomanyEleresiutvonala, UnitOfWorkLocalDb localCtx)
        {
            #region Helyi ContextType ellenorzes
            if (allomanyEleresiutvonala == null)
                throw new ArgumentNullException("allomanyEleresiutvonala");
            if (localCtx == null)
                throw new ArgumentNullException("localCtx");

            #endregion

            #region Fajlnev eldontes
            string strFileName = System.IO.Path.GetFileName(allomanyEleresiutvonala);
            #endregion

            #region Helyi valtozok
            IrasvedettAdatEntity aUtolsoBetoltottAllomany;
            // The date comes from this manager's document, not from the file at the path. The path
            // only matters when the document has no eloallitas_datuma.
            DateTime sUgyfelAllomanyEloallitasDatuma = readEloallitasDatuma(allomanyEleresiutvonala);
            #endregion

            #region Eldontes es visszateres

            bool filenevSzerintBetoltott = false;
            // Only CIK_ and MCIK_ names are treated as local. Anything else is logged and rejected
            // below, so callers must route other files to the global overload.
            if (strFileName.StartsWith("CIK_") ||
              strFileName.StartsWith("MCIK_")
              )
            {
                // The most recent local load record. A null result means nothing has been loaded
                // locally yet, so only the name match can make the result true.
                aUtolsoBetoltottAllomany = UtolsoBetoltottLokalTorzs(localCtx);
                try
                {
                    // First throws when no stored record has this name. The empty catch turns that
                    // case into "not loaded by name" instead of an error.
                    IrasvedettAdatEntity entity = this.FilenevvelBetoltottLokalTorzs(localCtx, strFileName);
                    if (entity != null)
                        filenevSzerintBetoltott = true;
                }
                catch (Exception) { }
            }
            else
            {
                Logolas.Instance.Error(string.Format("IrasvedettAdatManager.VanUjabbMarBetoltve() ez nem is lokális:{0}", allomanyEleresiutvonala));
                // Reached only for names without a CIK_ or MCIK_ prefix. The error is logged
                // before it is thrown, so it appears in the log even if a caller swallows it.
                throw new ApplicationException(string.Format("VanUjabbMarBetoltve: ez nem is lokális:{0}", allomanyEleresiutvonala));
            }
            // Example: the last local record was produced on day D and this document on day D-1,
            // so the result is true and the file is older. A document from day D or later gives
            // false unless its name was already loaded.
            if (filenevSzerintBetoltott || (aUtolsoBetoltottAllomany != null && sUgyfelAllomanyEloallitasDatuma < aUtolsoBetoltottAllomany.EloallitasDatuma))
                return true;
            return false;
            #endregion
        }
        /// <summary>
        /// Global check for one table key such as "Orszagok.xml". It returns true only when a
        /// previous record exists for that key and this document's production date is strictly
        /// earlier than the record's date.
        /// </summary>
        public bool VanUjabbMarBetoltve(string fajlNev, string fajlPath, UnitOfWorkGlobalDb globalCtx)
        {
            IrasvedettAdatEntity aUtolsoBetoltottAllomany = null;
            DateTime sUgyfelAllomanyEloallitasDatuma = readEloallitasDatuma(fajlPath);
            aUtolsoBetoltottAllomany = UtolsoBetoltottGlobalTorzs(fajlNev, globalCtx);
            // Equal dates give false, so reloading the same document replaces the table again.
            if (aUtolsoBetoltottAllomany != null && sUgyfelAllomanyEloallitasDatuma < aUtolsoBetoltottAllomany.EloallitasDatuma)
                return true;
            return false;
        }

        /// <summary>
        /// Looks up the local load record whose stored name equals the given name exactly, with a
        /// case-sensitive string comparison.
        /// </summary>
        private IrasvedettAdatEntity FilenevvelBetoltottLokalTorzs(UnitOfWorkLocalDb localCtx, string sFileName)
        {
            #region Helyi ContextType ellenorzes
            if (localCtx == null)
                throw new ArgumentNullException("localCtx");
            #endregion

            return localCtx.IrasvedettAdatRepo.GetList().First<IrasvedettAdatEntity>(r => r.FajlNev == sFileName);

        }
        private IrasvedettAdatEntity UtolsoBetoltottLokalTorzs(UnitOfWorkLocalDb localCtx)
        {
            #region Helyi ContextType ellenorzes
            if (localCtx == null)
                throw new ArgumentNullException("localCtx");
            #endregion

            // The local store is queried with an empty key, unlike the global lookup, which passes
            // the table's file name.
            return localCtx.IrasvedettAdatRepo.GetLast("");
        }
        private IrasvedettAdatEntity UtolsoBetoltottGlobalTorzs(string fajlNev, UnitOfWorkGlobalDb globalCtx)
        {
            #region Helyi ContextType ellenorzes
            if (globalCtx == null)
                throw new ArgumentNullException("globalCtx");
            #endregion

            // The file name is the key, so each global table has its own last-load history.
            return globalCtx.IrasvedettAdatRepo.GetLast(fajlNev);
        }

        /// <summary>
        /// Loads the local part of the document into the given context and returns the new load
        /// record. The record describes its content in Tartalom, a comma-separated list such as
        /// "TA_DIJADATOK,TA_RAGSZAM_TARTOMANY". It is stored only when that list is non-empty. No
        /// Commit is issued here.
        /// </summary>
        public IrasvedettAdatEntity LoadLocalData(UnitOfWorkLocalDb localCtx, string filePath, bool bOnlineMode, int iRagszamBetoltMaxElteres, int iRagszamBetoltOfflineMaxElteres)
        {
            #region Parameterellenorzes
            if (localCtx == null)
                throw new ArgumentNullException("localCtx");
            if (filePath == null)
                throw new ArgumentNullException("filePath");
            #endregion

            #region Helyi valtozok
            bool VanUjRagszamTartomany = false;
            string tartalomString = string.Empty;

            // The production date is read without a path. When the document lacks
            // eloallitas_datuma, it becomes today's date at midnight, and that value also drives
            // the range age check below.
            IrasvedettAdatEntity ujIrasvedettAllomany = new IrasvedettAdatEntity
            {
                BetoltesDatuma = System.DateTime.Now,
                EloallitasDatuma = this.readEloallitasDatuma(null)
            };
            #endregion

            FileInfo fileInfo = new FileInfo(filePath);
            // The download time is taken from the file's creation time on disk, not from the
            // document.
            ujIrasvedettAllomany.LetoltesDatuma = fileInfo.CreationTime;
            // An MCIK_ file is stored under its CIK_ name by dropping the leading "M". For
            // example, "MCIK_42.xml" is recorded as "CIK_42.xml", which is the name the filename
            // check in VanUjabbMarBetoltve matches against.
            ujIrasvedettAllomany.FajlNev = fileInfo.Name.StartsWith("MCIK_") ? fileInfo.Name.Substring(1) : fileInfo.Name;

            // Collects the lokal_torzsek versions and, through the ref arguments, the content
            // markers and whether any new range was added. Range checks run against localCtx
            // during this call. Any malformed element aborts the whole load with an
            // ApplicationException.
            ujIrasvedettAllomany.TorzsadatVerziok = GetTorzsAdatVerziok(ref localCtx, ref tartalomString, ref VanUjRagszamTartomany,
              bOnlineMode, iRagszamBetoltMaxElteres, iRagszamBetoltOfflineMaxElteres, ujIrasvedettAllomany.EloallitasDatuma);

            // The accounts are processed after the versions, so the TA_DIJADATOK marker may
            // already be present. The Contains check below keeps it from being added twice.
            List<SzamlaszamEntity> szamlaszamok = this.GetSzamlaszamok();
            if (szamlaszamok != null && szamlaszamok.Count > 0)
            {
                localCtx.SzamlaszamRepo.ClearSzamlaszamok();
                szamlaszamok.ForEach(x => localCtx.SzamlaszamRepo.Add(x));

                // csak akkor jegyezzuk fel a torzsadatnak, ha van bankszamlaszam
                if (!tartalomString.Contains("TA_DIJADATOK"))
                {
                    // Example: when tartalomString is "TA_RAGSZAM_TARTOMANY", it becomes
                    // "TA_RAGSZAM_TARTOMANY,TA_DIJADATOK". When it is empty, it becomes just
                    // "TA_DIJADATOK".
                    tartalomString += string.IsNullOrEmpty(tartalomString) ? "TA_DIJADATOK" : string.Format(",{0}", "TA_DIJADATOK");
                }
            }
            else
            {
                // The existing accounts are removed even when the document has none. A file
                // without bankszamla_szamok therefore empties the stored list, but it adds no
                // content marker.
                localCtx.SzamlaszamRepo.ClearSzamlaszamok();
            }

            // When no section produced content, nothing is recorded, the range closing is skipped,
            // and the returned entity is never stored.
            if (!string.IsNullOrEmpty(tartalomString))
            {
                // Closing existing ranges happens only for a path containing "MCIK_", and only
                // when at least one range from this document was accepted as new.
                if (filePath.Contains("MCIK_"))
                {
                    if (VanUjRagszamTartomany)
                    {
                        localCtx.Ragszamok.RagszamTartomanyokLezarasa();
                    }
                }

                ujIrasvedettAllomany.Tartalom = tartalomString;

                // Stores the load record, and with it its version collection, in the local store.
                // This is the record that UtolsoBetoltottLokalTorzs and
                // FilenevvelBetoltottLokalTorzs later find.
                localCtx.IrasvedettAdatRepo.AddIrasvedettAdatToLocal(ujIrasvedettAllomany);

                // Records the document's production date as the local data's query time, through
                // the same context.
                UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.LocalTorzs, ujIrasvedettAllomany.EloallitasDatuma, localCtx);
            }
            return ujIrasvedettAllomany;
        }
        /// <summary>
        /// Loads every global table found in the document into the shared store, one fresh unit of
        /// work per call. Each table is replaced only when VanUjabbMarBetoltve says no newer copy
        /// is already recorded for its key. A single load record with content "TA_CIMADATOK" is
        /// written when any table changed.
        /// </summary>
        public IrasvedettAdatEntity LoadGlobalData(string filePath)
        {
            bool BReloadCimadatok = false;
            IrasvedettAdatEntity aUjIrasvedettAllomany = new IrasvedettAdatEntity();
            // The lock covers the whole sequence of replace, commit and cache reload, so a second
            // global load waits until the first one has finished.
            lock (_globalLock)
            {
                // Disposing the context at the end of the using block releases it before the
                // reload, which opens its own context.
                using (UnitOfWorkGlobalDb globalCtx = new UnitOfWorkGlobalDb())
                {
                    ICimadatokRepository repo = globalCtx.Cimadatok;
                    string tartalomString = string.Empty;
                    if (_ugyfelFileXmlDocument.DocumentElement != null)
                    {
                        XmlNode ugyfelFileElBozisLetrehozDatum = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("eloallitas_datuma");
                        // If the root element is missing, EloallitasDatuma keeps the entity's
                        // default. Otherwise, a missing eloallitas_datuma gives the current time
                        // including the time of day, unlike readEloallitasDatuma, which gives
                        // today at midnight.
                        aUjIrasvedettAllomany.EloallitasDatuma = ugyfelFileElBozisLetrehozDatum != null ? ParseDateTime(ugyfelFileElBozisLetrehozDatum) : System.DateTime.Now;
                    }
                    aUjIrasvedettAllomany.BetoltesDatuma = System.DateTime.Now;
                    FileInfo fileInfo = new FileInfo(filePath);
                    aUjIrasvedettAllomany.LetoltesDatuma = fileInfo.CreationTime;
                    aUjIrasvedettAllomany.FajlNev = fileInfo.Name.StartsWith("MCIK_") ? fileInfo.Name.Substring(1) : fileInfo.Name;

                    // Every table follows the same pattern: read it from the document; skip it if
                    // it is absent or empty; skip it if the store already holds data produced
                    // later; otherwise replace it, record the query time and mark that a reload is
                    // needed. The key, such as "Cimadatok.xml", is fixed per table.
                    List<CimadatokEntity> cimadatok = GetCimadatok();
                    if (cimadatok != null && cimadatok.Count > 0)
                    {
                        // The decision compares this document's production date with the last
                        // global record for this key. Those records are written by
                        // AddIrasvedettAdatToGlobal under FajlNev, so the keys only match when the
                        // record names line up.
                        if (!VanUjabbMarBetoltve("Cimadatok.xml", filePath, globalCtx))
                        {
                            repo.ReplaceCimadatok(cimadatok);

                            UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.GlobalCimadatok, aUjIrasvedettAllomany.EloallitasDatuma, globalCtx);

                            BReloadCimadatok = true;
                        }
                    }

                    List<IdoablakEntity> idoablakok = GetIdoablakok();
                    if (idoablakok != null && idoablakok.Count > 0)
                    {
                        if (!VanUjabbMarBetoltve("Idoablakok.xml", filePath, globalCtx))
                        {
                            repo.ReplaceIdoablakok(idoablakok);

                            UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.GlobalIdoablakok, aUjIrasvedettAllomany.EloallitasDatuma, globalCtx);

                            BReloadCimadatok = true;
                        }
                    }

                    List<HulladekEntity> hulladekok = GetHulladekok();
                    if (hulladekok != null && hulladekok.Count > 0)
                    {
                        if (!VanUjabbMarBetoltve("Hulladekok.xml", filePath, globalCtx))
                        {
                            repo.ReplaceHulladek(hulladekok);
                            UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.GlobalHulladekok, aUjIrasvedettAllomany.EloallitasDatuma, globalCtx);

                            BReloadCimadatok = true;
                        }
                    }

                    List<OrszagEntity> orszagok = GetOrszagok();
                    if (orszagok != null && orszagok.Count > 0)
                    {
                        if (!VanUjabbMarBetoltve("Orszagok.xml", filePath, globalCtx))
                        {
                            repo.ReplaceOrszag(orszagok);
                            UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.GlobalOrszagok, aUjIrasvedettAllomany.EloallitasDatuma, globalCtx);
                            BReloadCimadatok = true;
                        }
                    }

                    List<ValutaEntity> valutak = GetValutak();
                    if (valutak != null && valutak.Count > 0)
                    {
                        if (!VanUjabbMarBetoltve("Valutak.xml", filePath, globalCtx))
                        {
                            repo.ReplaceValuta(valutak);
                            UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.GlobalValutak, aUjIrasvedettAllomany.EloallitasDatuma, globalCtx);
                            BReloadCimadatok = true;
                        }
                    }

                    List<ValasztasEntity> valasztasok = GetValasztasok();
                    if (valasztasok != null && valasztasok.Count > 0)
                    {
                        if (!VanUjabbMarBetoltve("Valasztasok.xml", filePath, globalCtx))
                        {
                            repo.ReplaceValasztasok(valasztasok);
                            UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.GlobalValasztasok, aUjIrasvedettAllomany.EloallitasDatuma, globalCtx);
                            BReloadCimadatok = true;
                        }
                    }


                    // Postal codes and street names are not replaced one by one. Each list is
                    // checked here and set to null when the store already holds newer data, and
                    // both lists then go through the single combined call below.
                    List<IrszamEntity> irszamok = GetIrszamok();
                    if (irszamok != null && irszamok.Count > 0)
                    {
                        if (!VanUjabbMarBetoltve("Iranyitoszamok.xml", filePath, globalCtx))
                        {
                            UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.GlobalIranyitoszamok, aUjIrasvedettAllomany.EloallitasDatuma, globalCtx);
                            BReloadCimadatok = true;
                        }
                        else
                            irszamok = null;
                    }

                    // Same pattern as the postal codes. An already newer street list is passed on
                    // as null instead of being replaced.
                    List<Kozterulet_tempPOCO> kozteruletek = GetKozteruletek();
                    if (kozteruletek != null && kozteruletek.Count > 0)
                    {
                        if (!VanUjabbMarBetoltve("Kozteruletek.xml", filePath, globalCtx))
                        {
                            UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.GlobalKozteruletek, aUjIrasvedettAllomany.EloallitasDatuma, globalCtx);
                            BReloadCimadatok = true;
                        }
                        else
                            kozteruletek = null;
                    }

                    // Called unconditionally. Either argument can be null when the store is newer,
                    // or an empty list when the document has no such section.
                    repo.ReplaceKozterEsIrsz(kozteruletek, irszamok);


                    List<JellegEntity> jellegek = GetJellegek();
                    if (jellegek != null && jellegek.Count > 0)
                    {
                        if (!VanUjabbMarBetoltve("Jellegek.xml", filePath, globalCtx))
                        {
                            repo.ReplaceJellegek(jellegek);
                            UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.GlobalJellegek, aUjIrasvedettAllomany.EloallitasDatuma, globalCtx);
                            BReloadCimadatok = true;
                        }
                    }

                    // GetKorzetszamok throws when a node lacks a numeric hossz attribute, which
                    // aborts the whole global load before Commit.
                    List<sclsKorzetSzam> korzetszamok = GetKorzetszamok();
                    if (korzetszamok != null && korzetszamok.Count > 0)
                    {
                        if (!VanUjabbMarBetoltve("Korzetszamok.xml", filePath, globalCtx))
                        {
                            repo.ReplaceKorzetszamok(korzetszamok);
                            UpdateManager.Instance.LekerdezesIdopontRogzites(DownloadType.GlobalKorzetszamok, aUjIrasvedettAllomany.EloallitasDatuma, globalCtx);
                            BReloadCimadatok = true;
                        }
                    }


                    // Only a load that replaced at least one table leaves a load record.
                    if (BReloadCimadatok)
                    {
                        if (!tartalomString.Contains("TA_CIMADATOK"))
                        {
                            // tartalomString starts empty in this method, so the record's content
                            // is always exactly "TA_CIMADATOK".
                            tartalomString += string.IsNullOrEmpty(tartalomString) ? "TA_CIMADATOK" : ",TA_CIMADATOK";
                            aUjIrasvedettAllomany.Tartalom = tartalomString;

                            globalCtx.IrasvedettAdatRepo.AddIrasvedettAdatToGlobal(aUjIrasvedettAllomany);
                        }
                    }
                    // A single commit covers every table replaced above and the new load record,
                    // so an exception before this point writes nothing from this call.
                    globalCtx.Commit();
                }
                if (BReloadCimadatok)
                {
                    // The reload runs after the commit and outside the using block, on a new
                    // context that is not disposed here. It still runs inside the lock, so no
                    // other global load can slip in between.
                    new UnitOfWorkGlobalDb().ReloadCimadatok();
                }
            }
            return aUjIrasvedettAllomany;
        }

        /// <summary>
        /// Returns the later of two dates. When both are equal, dt2 is returned, which gives the
        /// same value.
        /// </summary>
        private DateTime max(DateTime dt1, DateTime dt2)
        {
            if (dt1 > dt2) return dt1;
            return dt2;
        }
        /// <summary>
        /// Csak akkor hívható ha a local context van kitöltve!
        /// </summary>
        /// <param name="pUjIrasvedettAllomany"></param>
        public void ErvennyesegKezeles(UnitOfWorkLocalDb localCtx, IrasvedettAdatEntity pUjIrasvedettAllomany)
        {
            // For each non-fee version, any overlapping older version with the same type and
            // agreement id is shortened, or the new one is pushed later, so the two windows no
            // longer overlap. The new version's end is then fixed to a far-future date. Agreements
            // missing from the new set are closed as of yesterday. All changes are made in place
            // on tracked entities; no Commit is issued here.
            if (pUjIrasvedettAllomany.TorzsadatVerziok != null)
            {
                foreach (TorzsadatVerziokEntity ujVerzio in pUjIrasvedettAllomany.TorzsadatVerziok)
                {
                    // The four fee types are left untouched, so their ErvTol and ErvIg stay
                    // exactly as parsed from the file.
                    if (ujVerzio.Tipus != (int)TorzsadatVerzioTipus.AlapszolgDij &&
                        ujVerzio.Tipus != (int)TorzsadatVerzioTipus.KulonszolgDij &&
                        ujVerzio.Tipus != (int)TorzsadatVerzioTipus.SzorzosDij &&
                        ujVerzio.Tipus != (int)TorzsadatVerzioTipus.LepcsosDij)
                    {
                        try
                        {
                            // The stored versions of the same type and agreement id. Only those
                            // that end after the new version's start are adjusted below.
                            IList<TorzsadatVerziokEntity> regiVerzio = localCtx.TorzsadatRepo.ListTorzsadatVerziok((TorzsadatVerzioTipus)ujVerzio.Tipus, ujVerzio.MegallAzon);
                            if (regiVerzio != null && regiVerzio.Count > 0)
                            {
                                // létezik-e ilyen torzs korabban
                                foreach (TorzsadatVerziokEntity regiVerzioElement in regiVerzio)
                                {
                                    // sima else-ágon csak sima új elem keletkezik, itt foglalkozni kell a régivel is!
                                    if (regiVerzioElement.Id != ujVerzio.Id && regiVerzioElement.ErvIg > ujVerzio.ErvTol)
                                    {
                                        // vizsgalat, hogy régi verzió érvényessége korábban jár le, mint a mostani kezdő dátum
                                        if (regiVerzioElement.ErvIg < System.DateTime.Now)
                                        {
                                            // The overlapping old version has already expired, so
                                            // it is left alone and the new version starts today.
                                            // Example: the new version starts on day D-10, the old
                                            // one ended on day D-2, and the new one now starts on
                                            // D.
                                            ujVerzio.ErvTol = System.DateTime.Now.Date;
                                        }
                                        else
                                        {
                                            // The old version is still running. It is cut to end
                                            // the day before the later of the new start and today,
                                            // and the new version starts the next day. Example:
                                            // today is day D, the new start is D+5 and the old end
                                            // is D+10, so the old end becomes D+4 and the new
                                            // start stays D+5.
                                            regiVerzioElement.ErvIg = max(ujVerzio.ErvTol.Date, System.DateTime.Now.Date).AddDays(-1);
                                            ujVerzio.ErvTol = regiVerzioElement.ErvIg.AddDays(1);
                                        }
                                    }
                                }
                            }
                            // After the overlap handling, every non-fee version gets the same
                            // fixed end date, whatever ervig the file gave.
                            ujVerzio.ErvIg = new System.DateTime(9000, 12, 1);
                        }
                        catch (Exception exx)
                        {
                            // Any failure is rethrown with the version type's enum name prepended,
                            // and the whole original exception is included in the message text.
                            throw new Exception(string.Format("Ervenyessegkezelesi hiba: {0} => {1}", Enum.GetName(typeof(TorzsadatVerzioTipus), ujVerzio.Tipus), exx));
                        }
                    }
                }
                // megallapodasok torlese esetere vonatkozo intezkedes
                {
                    // The agreement ids present in the new set. When there are none, nothing is
                    // closed, so a file without agreements never ends existing ones.
                    string[] ujMegallapodasok = (from megallapodasok in pUjIrasvedettAllomany.TorzsadatVerziok
                                                 where megallapodasok.Tipus == (int)TorzsadatVerzioTipus.Megallapodas
                                                 select megallapodasok.MegallAzon).ToArray();

                    if (ujMegallapodasok.Length > 0)
                    {
                        // Every stored agreement version whose id is not in the new set becomes a
                        // candidate for closing. The query is enumerated only once, in the loop
                        // below.
                        var torlendoMegallapodasok = (from torzsadatVerziok in localCtx.TorzsadatRepo.ListTorzsadatVerziok(TorzsadatVerzioTipus.Megallapodas, null)
                                                      where (!ujMegallapodasok.Contains(torzsadatVerziok.MegallAzon))
                                                      select torzsadatVerziok);

                        foreach (var torlendoMegallapodas in torlendoMegallapodasok)
                        {
                            // Only agreements still valid today or later are closed, and they end
                            // yesterday. An agreement that has already expired keeps its original
                            // end date.
                            if (torlendoMegallapodas.ErvIg >= System.DateTime.Today)
                                torlendoMegallapodas.ErvIg = System.DateTime.Today.AddDays(-1);
                        }
                    }
                }
            }
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Parses the node text with the current culture's DateTime.Parse and enforces the
        /// inclusive range set by _sqlceMinDate and _sqlceMaxDate. A parse failure and an
        /// out-of-range date both surface as an ApplicationException carrying the node name, the
        /// text and the inner error.
        /// </summary>
        private DateTime ParseDateTime(XmlNode node)
        {
            try
            {
                var dt = DateTime.Parse(node.InnerText);
                // Example: "1700-01-01" parses, but it is below the lower bound, so it is rejected
                // here and rewrapped by the catch.
                if (dt < _sqlceMinDate || dt > _sqlceMaxDate)
                {
                    throw new Exception(string.Format("A dátumnak {0} és {1} közé kell esnie!", _sqlceMinDate, _sqlceMaxDate));
                }
                return dt;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(string.Format("{0} : érvénytelen dátum ({1})! {2}", node.Name, node.InnerText, ex));
            }
        }

        /// <summary>
        /// Walks the children of ugyfel_adat/lokal_torzsek and builds one version entity per
        /// agreement, at most one for the range section, and one for each other element. It reports
        /// through ref whether any range is new and appends content markers to tartalomString. Any
        /// error other than a per-range one aborts the whole walk.
        /// </summary>
        private ICollection<TorzsadatVerziokEntity> GetTorzsAdatVerziok(ref UnitOfWorkLocalDb localCtx, ref string tartalomString,
            ref bool vanUjRagszamTartomany, bool bOnlineMode, int iRagszamBetoltMaxElteres, int iRagszamBetoltOfflineMaxElteres, DateTime EloallitasDatuma)
        {
            // The flag is reset on entry, so it reflects only this document's ranges.
            vanUjRagszamTartomany = false;
            List<TorzsadatVerziokEntity> torzsadatVerziok = new List<TorzsadatVerziokEntity>();
            // The path is absolute and includes the root, so a root element not named ugyfelfajl
            // yields no versions and an empty list.
            XmlNode torzsAdatVerziokNode = _ugyfelFileXmlDocument.SelectSingleNode("ugyfelfajl/ugyfel_adat/lokal_torzsek");
            if (torzsAdatVerziokNode != null && torzsAdatVerziokNode.ChildNodes.Count > 0)
            {
                foreach (XmlNode node in torzsAdatVerziokNode.ChildNodes)
                {
                    try
                    {
                        TorzsadatVerziokEntity torzsadatVerzio;
                        // Element names are compared case-insensitively here and in the switch
                        // below.
                        if (node.Name.ToLower().Equals("megallapodasok"))
                        {
                            foreach (XmlNode megallapodasNode in node.ChildNodes)
                            {
                                // Each agreement needs azonosito, ervtol and ervig children. A
                                // missing one throws, which the outer catch rewraps. Both
                                // agreement lists hold exactly one item, and that item is null for
                                // the kind that does not apply, as decided by the euv value.
                                torzsadatVerzio = new TorzsadatVerziokEntity
                                {
                                    MegallAzon = megallapodasNode.SelectSingleNode("azonosito").InnerText,
                                    ErvTol = ParseDateTime(megallapodasNode.SelectSingleNode("ervtol")),
                                    ErvIg = ParseDateTime(megallapodasNode.SelectSingleNode("ervig")),
                                    Megallapodasok = new List<MegallapodasEntity> { GetMegallapodas(megallapodasNode) },
                                    NemzetkoziMegallapodasok = new List<NemzetkoziMegallapodasEntity> { GetNemzetkoziMegallapodas(megallapodasNode) },
                                    Tipus = (int)TorzsadatVerzioTipus.Megallapodas,
                                    Torzs = "TA_DIJADATOK"
                                };
                                torzsadatVerziok.Add(torzsadatVerzio);
                            }

                            if (!tartalomString.Contains("TA_DIJADATOK"))
                            {
                                tartalomString += string.IsNullOrEmpty(tartalomString) ? "TA_DIJADATOK" : string.Format(",{0}", "TA_DIJADATOK");
                            }
                        }
                        else if (node.Name.ToLower().Equals("ragszamok"))
                        {
                            bool bIsFalseReplacingRagszamok = false;
                            // Age of the document in days, measured from its production date to
                            // now. Example: with an online limit of 5 and a document produced 7
                            // days ago, TotalDays is about 7, which exceeds 5, so all ranges are
                            // skipped and an error is logged.
                            TimeSpan EloallitasDatumMostaniDatumElteres = System.DateTime.Now - EloallitasDatuma;
                            if (bOnlineMode)
                            {
                                // The limit is exclusive. A document exactly as old as the limit
                                // is still loaded.
                                if (EloallitasDatumMostaniDatumElteres.TotalDays > iRagszamBetoltMaxElteres)
                                    bIsFalseReplacingRagszamok = true;
                            }
                            else
                            {
                                if (EloallitasDatumMostaniDatumElteres.TotalDays > iRagszamBetoltOfflineMaxElteres)
                                    bIsFalseReplacingRagszamok = true;
                            }
                            if (!bIsFalseReplacingRagszamok)
                            {
                                // A single version entity carries all accepted ranges. Its
                                // validity window becomes the earliest ervtol and the latest ervig
                                // among the ranges parsed below.
                                TorzsadatVerziokEntity ragszamokVerzio = new TorzsadatVerziokEntity { Ragszamok = new List<RagszamEntity>(), Tipus = (int)TorzsadatVerzioTipus.Ragszam, Torzs = "TA_RAGSZAM_TARTOMANY" };

                                // isFirstElement stays true until one range parses without
                                // throwing. It both seeds the window and decides whether the
                                // version is kept.
                                bool isFirstElement = true;
                                foreach (XmlNode ragszamNode in node.ChildNodes)
                                {
                                    try
                                    {
                                        var ervTol = ParseDateTime(ragszamNode.SelectSingleNode("ervtol"));
                                        var ervIg = ParseDateTime(ragszamNode.SelectSingleNode("ervig"));
                                        int kategoria = 1;
                                        // A missing or non-numeric kategoria falls back to 1,
                                        // whereas a bad kezdo or zaro throws and skips the range.
                                        try { kategoria = int.Parse(ragszamNode.SelectSingleNode("kategoria").InnerText); }
                                        catch { kategoria = 1; }

                                        var ragszam = new RagszamEntity { Kezdo = int.Parse(ragszamNode.SelectSingleNode("kezdo").InnerText), Zaro = int.Parse(ragszamNode.SelectSingleNode("zaro").InnerText), ErvIg = ervIg, ErvTol = ervTol, Kategoria = kategoria };

                                        // The non-short-circuit OR means the first parsed range
                                        // always seeds the bounds. The window also widens for
                                        // ranges that are later rejected as overlapping.
                                        if ((ervTol < ragszamokVerzio.ErvTol) | isFirstElement) ragszamokVerzio.ErvTol = ervTol;
                                        if ((ervIg > ragszamokVerzio.ErvIg) | isFirstElement) ragszamokVerzio.ErvIg = ervIg;

                                        bool isIntervallumHozzaadva = false;
                                        bool isIntervallumAtfedesben = false;
                                        bool isTopOlvasoIntervallum = false;
                                        // The store decides through the three ref flags whether
                                        // this range is new, overlaps an existing one, or neither.
                                        // Only the first two are acted on here.
                                        localCtx.Ragszamok.CheckNewRagszamTartomany(ref isIntervallumHozzaadva, ref isIntervallumAtfedesben, ref isTopOlvasoIntervallum, ragszam.Kezdo, ragszam.Zaro, ragszam.ErvTol, ragszam.ErvIg, ragszam.Kategoria);

                                        // An overlapping range is logged but does not fail the
                                        // load. A range that is neither added nor overlapping is
                                        // dropped silently.
                                        if (isIntervallumHozzaadva)
                                        {
                                            ragszamokVerzio.Ragszamok.Add(ragszam);
                                            vanUjRagszamTartomany = true;
                                        }
                                        else if (isIntervallumAtfedesben)
                                        {
                                            Logolas.Instance.Error("Az ügyfálfájl hibás ragszámtartományt is tartalmaz!", new Exception("Az ügyfél állományban található ragszám tartomány átfedésben van az adatbázisban található valamelyik ragszám tartománnyal!"));
                                        }

                                        isFirstElement = false;
                                    }
                                    catch (Exception exx)
                                    {
                                        Logolas.Instance.Error("Az ügyfálfájl hibás ragszámtartományt is tartalmaz!", exx);
                                    }
                                }

                                // The version is added whenever at least one range parsed, even if
                                // none of them was new. Its Ragszamok list can then be empty.
                                if (!isFirstElement)
                                {
                                    torzsadatVerziok.Add(ragszamokVerzio);
                                    if (!tartalomString.Contains("TA_RAGSZAM_TARTOMANY"))
                                    {
                                        tartalomString += string.IsNullOrEmpty(tartalomString) ? "TA_RAGSZAM_TARTOMANY" : string.Format(",{0}", "TA_RAGSZAM_TARTOMANY");
                                    }
                                }
                            }
                            else
                            {
                                // Ranges are skipped because the document is too old. This is
                                // logged as an error with no exception, and no content marker is
                                // added.
                                Logolas.Instance.Error("A ragszám tartományok betöltése az ügyfél állományból nem történik meg, mert az állomány létrehozási ideje és a betöltési idő közötti napok száma meghaladja a maximálisan megengedett mértéket!", null);
                            }
                        }
                        else
                        {
                            // Any other element becomes a single version holding a list of rows.
                            // megall_azon is optional, while ervtol and ervig are required,
                            // because ParseDateTime throws without them.
                            var torzsAdatVerzio = new TorzsadatVerziokEntity();

                            XmlNode megallazonNode = node.SelectSingleNode("megall_azon");
                            if (megallazonNode != null)
                            {
                                torzsAdatVerzio.MegallAzon = megallazonNode.InnerText;
                            }

                            torzsAdatVerzio.ErvTol = ParseDateTime(node.SelectSingleNode("ervtol"));
                            torzsAdatVerzio.ErvIg = ParseDateTime(node.SelectSingleNode("ervig"));

                            torzsAdatVerzio.Torzs = "TA_DIJADATOK";

                            // An element name not in this switch still produces a version with no
                            // rows, and its Tipus is left at its default. It is added and marked
                            // as TA_DIJADATOK like the others.
                            switch (node.Name.ToLower())
                            {
                                case "alapszolgdijak":
                                    torzsAdatVerzio.AlapszolgDijak = GetTorzsadatFromXml<sclsAlapszolgDij>(node);
                                    torzsAdatVerzio.Tipus = (int)TorzsadatVerzioTipus.AlapszolgDij;
                                    break;
                                case "kulonszolgdijak":
                                    torzsAdatVerzio.KulonszolgDijak = GetTorzsadatFromXml<sclsKulonszolgDij>(node);
                                    torzsAdatVerzio.Tipus = (int)TorzsadatVerzioTipus.KulonszolgDij;
                                    break;
                                case "szorzosdijak":
                                    torzsAdatVerzio.SzorzosDijak = GetTorzsadatFromXml<sclsSzorzosDij>(node);
                                    torzsAdatVerzio.Tipus = (int)TorzsadatVerzioTipus.SzorzosDij;
                                    break;
                                case "lepcsosdijak":
                                    torzsAdatVerzio.LepcsosDijak = GetTorzsadatFromXml<sclsLepcsosDij>(node);
                                    torzsAdatVerzio.Tipus = (int)TorzsadatVerzioTipus.LepcsosDij;
                                    break;
                                case "szolgfeltek":
                                    torzsAdatVerzio.SzolgFelt = GetTorzsadatFromXml<sclsSzolgFelt>(node);
                                    torzsAdatVerzio.Tipus = (int)TorzsadatVerzioTipus.SzolgFelt;
                                    if (torzsAdatVerzio.SzolgFelt != null && torzsAdatVerzio.SzolgFelt.Count > 0)
                                    {
                                        foreach (var sft in torzsAdatVerzio.SzolgFelt)
                                        {
                                            // Each of the five service codes that begins with
                                            // "VAK" is replaced by "def", and other values are
                                            // kept. Example: "VAK12" becomes "def", while "AB" is
                                            // unchanged.
                                            if (!string.IsNullOrEmpty(sft.sFKod1) && sft.sFKod1.StartsWith("VAK")) sft.sFKod1 = "def";
                                            if (!string.IsNullOrEmpty(sft.sFKod2) && sft.sFKod2.StartsWith("VAK")) sft.sFKod2 = "def";
                                            if (!string.IsNullOrEmpty(sft.sFKod3) && sft.sFKod3.StartsWith("VAK")) sft.sFKod3 = "def";
                                            if (!string.IsNullOrEmpty(sft.sFKod4) && sft.sFKod4.StartsWith("VAK")) sft.sFKod4 = "def";
                                            if (!string.IsNullOrEmpty(sft.sFKod5) && sft.sFKod5.StartsWith("VAK")) sft.sFKod5 = "def";
                                        }
                                    }
                                    break;
                                case "afakulcsok":
                                    torzsAdatVerzio.AfaKulcsok = GetTorzsadatFromXml<sclsAFAKulcs>(node);
                                    torzsAdatVerzio.Tipus = (int)TorzsadatVerzioTipus.AfaKulcs;
                                    break;
                                case "szolgparamok":
                                    torzsAdatVerzio.SzolgParams = GetTorzsadatFromXml<sclsSzolgParam>(node);
                                    torzsAdatVerzio.Tipus = (int)TorzsadatVerzioTipus.SzolgParam;
                                    break;
                            }
                            // Non-range sections are always marked as TA_DIJADATOK, even when
                            // their list of rows came out empty.
                            torzsadatVerziok.Add(torzsAdatVerzio);
                            if (!tartalomString.Contains("TA_DIJADATOK"))
                            {
                                tartalomString += string.IsNullOrEmpty(tartalomString) ? "TA_DIJADATOK" : string.Format(",{0}", "TA_DIJADATOK");
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Failures are wrapped with the element name, so one malformed agreement
                        // or fee element stops the whole local load.
                        throw new ApplicationException(string.Format("ugyfelfajl/ugyfel_adat/lokal_torzsek hibás elemet tartalmaz: {0} => {1}", node.Name ?? "???", ex));
                    }
                }
            }
            return torzsadatVerziok;
        }

        /// <summary>
        /// Csak lokalis, most ez: TA_RAGSZAM_TARTOMANY
        /// </summary>
        /// <returns></returns>
        private IEnumerable<RagszamEntity> GetRagszamok()
        {
            var result = new List<RagszamEntity>();
            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                // Reads ragszamok/ragszam_tartomany directly under the root. This is a different
                // location from the lokal_torzsek range section used by GetTorzsAdatVerziok.
                XmlNodeList ragszamokNodeList = _ugyfelFileXmlDocument.DocumentElement.SelectNodes("ragszamok/ragszam_tartomany");

                if (ragszamokNodeList != null)
                {
                    foreach (XmlNode node in ragszamokNodeList)
                    {
                        var ragszam = new RagszamEntity();

                        XmlNode kezdoNode = node.SelectSingleNode("kezdo");
                        if (kezdoNode != null)
                        {
                            // Only the first 7 characters are parsed after trimming. Example:
                            // "0012345X" gives 12345, while text shorter than 7 characters makes
                            // Substring throw.
                            ragszam.Kezdo = int.Parse(kezdoNode.InnerText.Substring(0, 7).Trim());
                        }

                        XmlNode zaroNode = node.SelectSingleNode("zaro");
                        if (zaroNode != null)
                        {
                            ragszam.Zaro = int.Parse(zaroNode.InnerText.Substring(0, 7).Trim());
                        }
                        result.Add(ragszam);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Reads bank accounts from ugyfel_adat/bankszamla_szamok, trimming the number but not the
        /// owner name. A child without a bankszamlaszam element gives an account whose number keeps
        /// the entity's default.
        /// </summary>
        private List<SzamlaszamEntity> GetSzamlaszamok()
        {
            var result = new List<SzamlaszamEntity>();
            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode szamlaszamokNode = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("ugyfel_adat/bankszamla_szamok");
                if (szamlaszamokNode != null)
                {
                    foreach (XmlNode node in szamlaszamokNode.ChildNodes)
                    {
                        var szamlaszam = new SzamlaszamEntity();
                        XmlNode szsNode = node.SelectSingleNode("bankszamlaszam");
                        if (szsNode != null)
                        {
                            szamlaszam.Szamlaszam = szsNode.InnerText.Trim();
                        }
                        XmlNode tulajdonosNode = node.SelectSingleNode("tulajdonos_nev");
                        if (tulajdonosNode != null)
                        {
                            szamlaszam.Tulajdonos = tulajdonosNode.InnerText;
                        }
                        // Duplicate account numbers are dropped, and the first occurrence and its
                        // owner are kept. Example: two entries for the same number with different
                        // owners give one entry with the first owner.
                        if (result.FirstOrDefault(sz => sz.Szamlaszam == szamlaszam.Szamlaszam) == null)
                        {
                            result.Add(szamlaszam);
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Creates one T per child element and keeps it only when at least one of its properties
        /// matched a child tag. An element with no matching tags is therefore skipped instead of
        /// added as an empty row.
        /// </summary>
        private List<T> GetTorzsadatFromXml<T>(XmlNode node)
        {
            var results = new List<T>();
            foreach (XmlNode elNode in node.ChildNodes)
            {
                // T must have a public parameterless constructor, otherwise Activator throws, and
                // the caller rewraps that as a malformed element.
                var torzsadat = (T)Activator.CreateInstance(typeof(T), new object[] { });
                if (SetObjectPropertysFromNode(elNode, torzsadat))
                {
                    results.Add(torzsadat);
                }
            }
            return results;
        }


        /// <summary>
        /// Address rows come from attributes of each child of global_torzsek/cimadatok. When the
        /// document's root is itself a cimadatok element, the rows are read from the root instead.
        /// </summary>
        private List<CimadatokEntity> GetCimadatok()
        {
            List<CimadatokEntity> results = new List<CimadatokEntity>();

            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode cimadatokNode = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("global_torzsek/cimadatok");

                // This fallback lets a document consisting of just one table load through the same
                // code. The same pattern repeats in each global reader below.
                if (cimadatokNode == null && _ugyfelFileXmlDocument.DocumentElement.Name.Equals("cimadatok"))
                {
                    cimadatokNode = _ugyfelFileXmlDocument.DocumentElement;
                }

                if (cimadatokNode != null && cimadatokNode.ChildNodes.Count > 0)
                {
                    foreach (XmlNode node in cimadatokNode.ChildNodes)
                    {
                        // Missing attributes become empty strings, except cimtipus, where an empty
                        // or non-numeric value makes int.Parse throw and aborts the global load.
                        var cimadatok = new CimadatokEntity
                        {
                            Irszam = GetXmlAttributeValue(node, "irszam"),
                            Telepules = GetXmlAttributeValue(node, "telepules"),
                            Megnevezes = GetXmlAttributeValue(node, "megnevezes"),
                            Leiras = GetXmlAttributeValue(node, "leiras"),
                            CimTipus = int.Parse(GetXmlAttributeValue(node, "cimtipus")),
                            Jelleg = GetXmlAttributeValue(node, "jelleg"),
                            Hazszam = GetXmlAttributeValue(node, "hazszam"),
                            KozteruletNev = GetXmlAttributeValue(node, "kozternev")
                        };

                        results.Add(cimadatok);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Time-window rows are read as plain attribute strings. Missing attributes give empty
        /// strings, and nothing is validated.
        /// </summary>
        private List<IdoablakEntity> GetIdoablakok()
        {
            List<IdoablakEntity> results = new List<IdoablakEntity>();

            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode idoablakokNode = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("global_torzsek/idoablakok");
                if (idoablakokNode == null && _ugyfelFileXmlDocument.DocumentElement.Name.Equals("idoablakok"))
                {
                    idoablakokNode = _ugyfelFileXmlDocument.DocumentElement;
                }

                if (idoablakokNode != null && idoablakokNode.ChildNodes.Count > 0)
                {
                    foreach (XmlNode node in idoablakokNode.ChildNodes)
                    {
                        var idoablakok = new IdoablakEntity
                        {
                            soronkkezb = GetXmlAttributeValue(node, "soronkkezb"),
                            oraszam = GetXmlAttributeValue(node, "oraszam"),
                            intervallum = GetXmlAttributeValue(node, "intervallum"),
                            objectname = GetXmlAttributeValue(node, "objectname")
                        };
                        results.Add(idoablakok);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Waste rows map the sEWCKod, sMegnevezes and sRovidNev attributes to the lowercase entity
        /// fields.
        /// </summary>
        private List<HulladekEntity> GetHulladekok()
        {
            List<HulladekEntity> results = new List<HulladekEntity>();

            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode hulladekokNode = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("global_torzsek/hulladekok");
                if (hulladekokNode == null && _ugyfelFileXmlDocument.DocumentElement.Name.Equals("hulladekok"))
                {
                    hulladekokNode = _ugyfelFileXmlDocument.DocumentElement;
                }

                if (hulladekokNode != null && hulladekokNode.ChildNodes.Count > 0)
                {
                    foreach (XmlNode node in hulladekokNode.ChildNodes)
                    {
                        HulladekEntity hulladek = new HulladekEntity
                        {
                            objectname = GetXmlAttributeValue(node, "objectname"),
                            ewckod = GetXmlAttributeValue(node, "sEWCKod"),
                            megnevezes = GetXmlAttributeValue(node, "sMegnevezes"),
                            rovidnev = GetXmlAttributeValue(node, "sRovidNev")
                        };
                        results.Add(hulladek);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Country rows are read from attributes. sNevA is optional and defaults to an empty
        /// string.
        /// </summary>
        private List<OrszagEntity> GetOrszagok()
        {
            var results = new List<OrszagEntity>();

            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode orszagokNode = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("global_torzsek/orszagok");

                if (orszagokNode == null && _ugyfelFileXmlDocument.DocumentElement.Name.Equals("orszagok"))
                {
                    orszagokNode = _ugyfelFileXmlDocument.DocumentElement;
                }

                if (orszagokNode != null && orszagokNode.ChildNodes.Count > 0)
                {
                    foreach (XmlNode node in orszagokNode.ChildNodes)
                    {
                        string aUgyfelFajlxOrszagNevA = "";
                        try { aUgyfelFajlxOrszagNevA = GetXmlAttributeValue(node, "sNevA"); }
                        catch (Exception)
                        {
                        }
                        // bShengeni goes through Convert.ToBoolean, which accepts only "True" or
                        // "False" in any case. A missing attribute gives an empty string, which
                        // throws and aborts the global load.
                        var orszagok = new OrszagEntity
                        {
                            objectname = GetXmlAttributeValue(node, "objectname"),
                            sOrszId = GetXmlAttributeValue(node, "sOrszId"),
                            sNev = GetXmlAttributeValue(node, "sNev"),
                            sLevVszlt = GetXmlAttributeValue(node, "sLevVszlt"),
                            sCsomVszlt = GetXmlAttributeValue(node, "sCsomVszlt"),
                            sEMSVszlt = GetXmlAttributeValue(node, "sEMSVszlt"),
                            sFaxVszlt = GetXmlAttributeValue(node, "sFaxVszlt"),
                            sTavVszlt = GetXmlAttributeValue(node, "sTavVszlt"),
                            sHivoKod = GetXmlAttributeValue(node, "sHivoKod"),
                            bShengeni = Convert.ToBoolean(GetXmlAttributeValue(node, "bShengeni")),
                            sNevA = aUgyfelFajlxOrszagNevA
                        };
                        results.Add(orszagok);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Currency rows are copied straight from attributes, and each missing attribute becomes an
        /// empty string.
        /// </summary>
        private List<ValutaEntity> GetValutak()
        {
            var results = new List<ValutaEntity>();

            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode valutakNode = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("global_torzsek/valutak");

                if (valutakNode == null && _ugyfelFileXmlDocument.DocumentElement.Name.Equals("valutak"))
                {
                    valutakNode = _ugyfelFileXmlDocument.DocumentElement;
                }

                if (valutakNode != null && valutakNode.ChildNodes.Count > 0)
                {
                    foreach (XmlNode node in valutakNode.ChildNodes)
                    {
                        var valuta = new ValutaEntity
                        {
                            objectname = GetXmlAttributeValue(node, "objectname"),
                            sValutanemId = GetXmlAttributeValue(node, "sValutanemId"),
                            sNev = GetXmlAttributeValue(node, "sNev"),
                            sTipus = GetXmlAttributeValue(node, "sTipus"),
                            sJel = GetXmlAttributeValue(node, "sJel")
                        };
                        results.Add(valuta);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Selection-list rows are copied from attributes with no parsing, so none of them can
        /// throw for bad content.
        /// </summary>
        private List<ValasztasEntity> GetValasztasok()
        {
            var results = new List<ValasztasEntity>();

            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode valasztasok = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("global_torzsek/valasztasok");

                if (valasztasok == null && _ugyfelFileXmlDocument.DocumentElement.Name.Equals("valasztasok"))
                {
                    valasztasok = _ugyfelFileXmlDocument.DocumentElement;
                }

                if (valasztasok != null && valasztasok.ChildNodes.Count > 0)
                {
                    foreach (XmlNode node in valasztasok.ChildNodes)
                    {
                        var valasztas = new ValasztasEntity
                        {
                            sLista = GetXmlAttributeValue(node, "sLista"),
                            sKod = GetXmlAttributeValue(node, "sKod"),
                            sNev = GetXmlAttributeValue(node, "sNev"),
                            sRovNev = GetXmlAttributeValue(node, "sRovNev"),
                            sParam = GetXmlAttributeValue(node, "sParam"),
                        };
                        results.Add(valasztas);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Postal-code rows, with the settlement name normalised by the converter below.
        /// </summary>
        private List<IrszamEntity> GetIrszamok()
        {
            var results = new List<IrszamEntity>();

            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode irszamok = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("global_torzsek/iranyitoszamok");

                if (irszamok == null && _ugyfelFileXmlDocument.DocumentElement.Name.Equals("iranyitoszamok"))
                {
                    irszamok = _ugyfelFileXmlDocument.DocumentElement;
                }

                if (irszamok != null && irszamok.ChildNodes.Count > 0)
                {
                    // A settlement starting with "BUDAPEST," is collapsed to "Budapest". Example:
                    // "BUDAPEST,X" becomes "Budapest", while "Budapest" and "BUDAPEST" stay
                    // unchanged because the comma is required.
                    Func<string, string> konvertal = x => x.StartsWith("BUDAPEST,") ? "Budapest" : x;
                    foreach (XmlNode node in irszamok.ChildNodes)
                    {
                        var irsz = new IrszamEntity
                        {
                            Irsz = GetXmlAttributeValue(node, "irszam"),
                            Telepules = konvertal(GetXmlAttributeValue(node, "telepules")),
                            Szolg = GetXmlAttributeValue(node, "szolg")
                        };
                        results.Add(irsz);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Each child contributes only its nev attribute.
        /// </summary>
        private List<JellegEntity> GetJellegek()
        {
            var results = new List<JellegEntity>();

            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode jellegek = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("global_torzsek/jellegek");

                if (jellegek == null && _ugyfelFileXmlDocument.DocumentElement.Name.Equals("jellegek"))
                {
                    jellegek = _ugyfelFileXmlDocument.DocumentElement;
                }

                if (jellegek != null && jellegek.ChildNodes.Count > 0)
                {
                    foreach (XmlNode node in jellegek.ChildNodes)
                    {
                        var jelleg = new JellegEntity
                        {
                            Nev = GetXmlAttributeValue(node, "nev")
                        };
                        results.Add(jelleg);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Street rows are read into a temporary type, because they are replaced together with
        /// postal codes through ReplaceKozterEsIrsz.
        /// </summary>
        private List<Kozterulet_tempPOCO> GetKozteruletek()
        {
            var results = new List<Kozterulet_tempPOCO>();

            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode kozteruletek = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("global_torzsek/kozteruletek");

                if (kozteruletek == null && _ugyfelFileXmlDocument.DocumentElement.Name.Equals("kozteruletek"))
                {
                    kozteruletek = _ugyfelFileXmlDocument.DocumentElement;
                }

                if (kozteruletek != null && kozteruletek.ChildNodes.Count > 0)
                {
                    foreach (XmlNode node in kozteruletek.ChildNodes)
                    {
                        var kozteruletek_temp = new Kozterulet_tempPOCO
                        {
                            Telepules = GetXmlAttributeValue(node, "telepules"),
                            Irsz = GetXmlAttributeValue(node, "irszam"),
                            KozteruletNev = GetXmlAttributeValue(node, "nev"),
                            Jelleg = GetXmlAttributeValue(node, "jelleg")
                        };
                        results.Add(kozteruletek_temp);
                    }
                }
            }
            return results;
        }

        private List<sclsKorzetSzam> GetKorzetszamok()
        {
            var results = new List<sclsKorzetSzam>();

            if (_ugyfelFileXmlDocument.DocumentElement != null)
            {
                XmlNode korzetszamok = _ugyfelFileXmlDocument.DocumentElement.SelectSingleNode("global_torzsek/korzetszamok");

                if (korzetszamok == null && _ugyfelFileXmlDocument.DocumentElement.Name.Equals("korzetszamok"))
                {
                    korzetszamok = _ugyfelFileXmlDocument.DocumentElement;
                }

                if (korzetszamok != null && korzetszamok.ChildNodes.Count > 0)
                {
                    foreach (XmlNode node in korzetszamok.ChildNodes)
                    {
                        // hossz must be an integer. A missing attribute gives an empty string,
                        // which makes int.Parse throw.
                        var korzetszam = new sclsKorzetSzam
                        {
                            sKorzet = GetXmlAttributeValue(node, "szam"),
                            lHossz = int.Parse(GetXmlAttributeValue(node, "hossz"))
                        };
                        results.Add(korzetszam);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Visszaad egy adott attributumerteket, ha letezik, ellenkezo esetben ures string-et.
        /// </summary>
        private string GetXmlAttributeValue(XmlNode node, string name)
        {
            // Callers that parse the result, such as int.Parse or Convert.ToBoolean, receive the
            // empty string for a missing attribute and fail there, not here.
            if (node.Attributes != null && name != null && node.Attributes[name] != null)
            {
                return node.Attributes[name].Value;
            }
            return string.Empty;
        }

        /// <summary>
        /// Builds a domestic agreement from an agreement element, or returns null when euv marks it
        /// as the union kind. GetNemzetkoziMegallapodas uses the same test with the opposite
        /// outcome, so for a given element exactly one of the two returns an object.
        /// </summary>
        private MegallapodasEntity GetMegallapodas(XmlNode megallapodasNode)
        {
            MegallapodasEntity megallapodas = null;
            if (megallapodasNode != null)
            {
                // Union dij
                bool isUnionDij = false;
                // The union test is true only when euv's first child has the value "8". A missing
                // euv or an empty euv throws inside the try and counts as not union.
                try { isUnionDij = (megallapodasNode.SelectSingleNode("euv")).FirstChild.Value.Equals("8"); }
                catch { }
                if (!isUnionDij)
                {
                    megallapodas = new MegallapodasEntity();
                    if (megallapodasNode.Attributes != null)
                    {
                        // The extra attribute is required, and its absence throws. The outer
                        // handler in GetTorzsAdatVerziok then rewraps that as a malformed element.
                        megallapodas.IsExtra = megallapodasNode.Attributes["extra"].Value.Equals("1");
                        XmlNode azonosito = megallapodasNode.SelectSingleNode("azonosito");
                        if (azonosito != null)
                        {
                            megallapodas.Azonosito = azonosito.InnerText;
                        }
                        XmlNode felvevohelyek = megallapodasNode.SelectSingleNode("felvevohelyek");
                        // Pickup places are restricted only when felvevohelyek carries an osszes
                        // attribute whose value is not "1". A missing element or a missing
                        // attribute means the agreement can be used anywhere.
                        if (felvevohelyek != null && felvevohelyek.Attributes != null && felvevohelyek.Attributes["osszes"] != null && !felvevohelyek.Attributes["osszes"].Value.Equals("1"))
                        {
                            megallapodas.IsBarholFelveheto = false;
                            megallapodas.Felvevohelyek = GetFelvevohelyek(megallapodasNode);
                        }
                        else
                        {
                            megallapodas.IsBarholFelveheto = true;
                        }
                    }
                }
            }
            return megallapodas;
        }

        /// <summary>
        /// The international counterpart of GetMegallapodas, with the same parsing. It returns an
        /// object only when euv is "8".
        /// </summary>
        private NemzetkoziMegallapodasEntity GetNemzetkoziMegallapodas(XmlNode megallapodasNode)
        {
            NemzetkoziMegallapodasEntity megallapodas = null;
            if (megallapodasNode != null)
            {
                // Union dij
                bool isUnionDij = false;
                try { isUnionDij = (megallapodasNode.SelectSingleNode("euv")).FirstChild.Value.Equals("8"); }
                catch { }
                // Union agreements are the inverse case of GetMegallapodas. For a non-union
                // element this method returns null.
                if (isUnionDij)
                {
                    megallapodas = new NemzetkoziMegallapodasEntity();
                    if (megallapodasNode.Attributes != null)
                    {
                        megallapodas.IsExtra = megallapodasNode.Attributes["extra"].Value.Equals("1");
                        XmlNode azonosito = megallapodasNode.SelectSingleNode("azonosito");
                        if (azonosito != null)
                        {
                            megallapodas.Azonosito = azonosito.InnerText;
                        }
                        XmlNode felvevohelyek = megallapodasNode.SelectSingleNode("felvevohelyek");
                        if (felvevohelyek != null && felvevohelyek.Attributes != null && felvevohelyek.Attributes["osszes"] != null && !felvevohelyek.Attributes["osszes"].Value.Equals("1"))
                        {
                            megallapodas.IsBarholFelveheto = false;
                            megallapodas.Felvevohelyek = GetNemzetkoziFelvevohelyek(megallapodasNode);
                        }
                        else
                        {
                            megallapodas.IsBarholFelveheto = true;
                        }
                    }
                }
            }
            return megallapodas;
        }


        /// <summary>
        /// Lists the pickup places under felvevohelyek/felvevohely. Name and postal code are each
        /// optional and keep the entity's defaults when missing.
        /// </summary>
        private List<FelvevohelyEntity> GetFelvevohelyek(XmlNode pMegallapodasNode)
        {
            List<FelvevohelyEntity> felvevohelyek = new List<FelvevohelyEntity>();
            XmlNodeList felvevohelyekNode = pMegallapodasNode.SelectNodes("felvevohelyek/felvevohely");
            if (felvevohelyekNode != null)
            {
                foreach (XmlNode felvevohelyNode in felvevohelyekNode)
                {
                    FelvevohelyEntity felvevohely = new FelvevohelyEntity();
                    XmlNode felvevohelyNev = felvevohelyNode.SelectSingleNode("felvevohelynev");
                    if (felvevohelyNev != null)
                    {
                        felvevohely.Nev = felvevohelyNev.InnerText;
                    }

                    XmlNode felvevohelyIrsz = felvevohelyNode.SelectSingleNode("felvevohelyirsz");
                    if (felvevohelyIrsz != null)
                    {
                        felvevohely.Irsz = felvevohelyIrsz.InnerText;
                    }
                    felvevohelyek.Add(felvevohely);
                }
            }
            return felvevohelyek;
        }

        /// <summary>
        /// Same as GetFelvevohelyek, but building the international pickup-place type.
        /// </summary>
        private List<NemzetkoziFelvevohelyEntity> GetNemzetkoziFelvevohelyek(XmlNode pMegallapodasNode)
        {
            List<NemzetkoziFelvevohelyEntity> felvevohelyek = new List<NemzetkoziFelvevohelyEntity>();
            XmlNodeList felvevohelyekNode = pMegallapodasNode.SelectNodes("felvevohelyek/felvevohely");
            if (felvevohelyekNode != null)
            {
                foreach (XmlNode felvevohelyNode in felvevohelyekNode)
                {
                    NemzetkoziFelvevohelyEntity felvevohely = new NemzetkoziFelvevohelyEntity();
                    XmlNode felvevohelyNev = felvevohelyNode.SelectSingleNode("felvevohelynev");
                    if (felvevohelyNev != null)
                    {
                        felvevohely.Nev = felvevohelyNev.InnerText;
                    }

                    XmlNode felvevohelyIrsz = felvevohelyNode.SelectSingleNode("felvevohelyirsz");
                    if (felvevohelyIrsz != null)
                    {
                        felvevohely.Irsz = felvevohelyIrsz.InnerText;
                    }
                    felvevohelyek.Add(felvevohely);
                }
            }
            return felvevohelyek;
        }

        /// <summary>
        /// targetObject propertyit megprobálja felülírni propertyNode child elemeiből származó változókkal
        /// </summary>
        private bool SetObjectPropertysFromNode(XmlNode propertyNode, object targetObject)
        {
            //Lista propertyinek lekerdezese
            var propertyInfos = targetObject.GetType().GetProperties();
            // Becomes true as soon as any one property finds a matching child. GetTorzsadatFromXml
            // uses it to drop rows that matched nothing.
            bool result = false;

            foreach (var propertyInfo in propertyInfos)
            {
                // The upper-case tag is tried first, then the exact property name. Example: a
                // property named Ar matches AR, and only falls back to Ar when AR is missing.
                XmlNode node = propertyNode.SelectSingleNode(propertyInfo.Name.ToUpper()) ?? propertyNode.SelectSingleNode(propertyInfo.Name);

                if (node != null)
                {
                    object value = node.InnerText;

                    double dbl = 0;
                    decimal dec = 0;

                    // Non-empty text is parsed with the en-US format, so "12.5" gives 12.5 on any
                    // machine. Empty text or unparsable text leaves 0, and unparsable text is also
                    // logged with the parent element's name.
                    if (propertyInfo.PropertyType == typeof(double) || propertyInfo.PropertyType == typeof(double?))
                    {
                        if (!string.IsNullOrEmpty(node.InnerText) && !double.TryParse(node.InnerText, NumberStyles.Number, _numberFormat, out dbl))
                        {
                            Logolas.Instance.Error(string.Format("Hibás számformátum! {0}", propertyNode.Name));
                        }
                        propertyInfo.SetValue(targetObject, dbl, null);
                    }
                    else if (propertyInfo.PropertyType == typeof(int) || propertyInfo.PropertyType == typeof(int?))
                    {
                        int intt;
                        // The int branch uses the current culture and does not log. Unparsable or
                        // empty text silently becomes 0.
                        int.TryParse(node.InnerText, out intt);
                        propertyInfo.SetValue(targetObject, intt, null);
                    }
                    else if (propertyInfo.PropertyType == typeof(decimal) || propertyInfo.PropertyType == typeof(decimal?))
                    {
                        if (!string.IsNullOrEmpty(node.InnerText) && !decimal.TryParse(node.InnerText, NumberStyles.Number, _numberFormat, out dec))
                        {
                            Logolas.Instance.Error(string.Format("Hibás számformátum! {0}", propertyNode.Name));
                        }
                        propertyInfo.SetValue(targetObject, dec, null);
                    }
                    else if (propertyInfo.PropertyType == typeof(string))
                    {
                        propertyInfo.SetValue(targetObject, node.InnerText, null);
                    }
                    else if (propertyInfo.PropertyType == typeof(bool) || propertyInfo.PropertyType == typeof(bool?))
                    {
                        bool res;
                        bool parsed;
                        // Only "1", or text that bool.TryParse reads as true such as "true" or
                        // "True", gives true. Everything else, including "0" and the empty string,
                        // gives false.
                        res = (node.InnerText.Equals("1") || (!node.InnerText.Equals("1") && bool.TryParse(node.InnerText, out parsed) && parsed));
                        propertyInfo.SetValue(targetObject, res, null);
                    }
                    else
                    {
                        // Any other property type is given the raw text as a string.
                        propertyInfo.SetValue(targetObject, value, null);
                    }
                    // Reaching this line means a child element matched a property, even if its
                    // value failed to parse and was stored as 0.
                    result = true;
                }
            }
            return result;
        }

        #endregion
    }
}
