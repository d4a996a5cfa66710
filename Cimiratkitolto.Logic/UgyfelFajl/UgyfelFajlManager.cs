/*
 * Imports an XML data file into the application's databases. Each public method reads the file
 * through UgyfelFajlBeolvasas and stores the XmlDocument in _ugyfelFajl. It hands that document to
 * an IrasvedettAdatManager, checks the user it carries with IsFelhasznaloValid, and writes through
 * UnitOfWorkGlobalDb and UnitOfWorkLocalDb units. Failures surface as UgyfelFajlBetoltesException
 * with a code string. The local database path lives in a field that the two registration methods
 * set and UgyfelFajlBetoltes only reads, so the order of calls on one instance matters.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;

namespace Cimiratkitolto.Logic.UgyfelFajl
{
    public class UgyfelFajlManager
    {
        private String _adatbazisAllomanyEleresiUtvonala = String.Empty;

        public UgyfelFajlManager()
        {
            _adatbazisManager = new AdatbazisManager();
        }

        private readonly AdatbazisManager _adatbazisManager;

        /// <summary>
        /// Document from the last read; each public method overwrites it before use, and Tipus
        /// classifies it.
        /// </summary>
        private XmlDocument _ugyfelFajl;
        /// <summary>
        /// Classifies the loaded document by its root element name: CimAdatok, iranyitoszamok or
        /// irasvedett_adatok. A missing document, a missing root or any other name gives
        /// Ismeretlen.
        /// </summary>
        private UgyfelFajlTipus Tipus
        {
            get
            {
                if (_ugyfelFajl != null)
                {
                    if (_ugyfelFajl.DocumentElement != null && _ugyfelFajl.DocumentElement.Name.Equals("CimAdatok"))
                    {
                        return UgyfelFajlTipus.CimadatTorzs;
                    }
                    if (_ugyfelFajl.DocumentElement != null && _ugyfelFajl.DocumentElement.Name.Equals("iranyitoszamok"))
                    {
                        return UgyfelFajlTipus.IranyitoszamTorzs;
                    }
                    if (_ugyfelFajl.DocumentElement != null && _ugyfelFajl.DocumentElement.Name.Equals("irasvedett_adatok"))
                    {
                        return UgyfelFajlTipus.IrasvedettAdat;
                    }
                    else
                        return UgyfelFajlTipus.Ismeretlen;
                }
                else 
                    return UgyfelFajlTipus.Ismeretlen;
            }
        }

        /// <summary>
        /// Imports data for an existing user from an unencrypted file, because no key is passed to
        /// the reader. The file must classify as IrasvedettAdat, carry the same Azonosito as
        /// aktualisFelhasznalo and hold a valid user. Otherwise the same failure code is thrown
        /// before any database is opened.
        /// </summary>
        public void RegiUgyfelRegisztracio(FelhasznaloEntity aktualisFelhasznalo, string ugyfelFajl)
        {
            _ugyfelFajl = UgyfelFajlBeolvasas(ugyfelFajl);

            if (this.Tipus != UgyfelFajlTipus.IrasvedettAdat)
            {
                throw new UgyfelFajlBetoltesException("UGYFELFAJL_BETOLTES_SIKERTELEN");
            }

            IrasvedettAdatManager manager = new IrasvedettAdatManager(_ugyfelFajl);
            FelhasznaloEntity ujFelhasznalo = manager.GetFelhasznalo();

            if ((ujFelhasznalo.Azonosito != aktualisFelhasznalo.Azonosito))
            {
                throw new UgyfelFajlBetoltesException("UGYFELFAJL_BETOLTES_SIKERTELEN");
            }

            if(!IsFelhasznaloValid(ujFelhasznalo))
            {
                throw new UgyfelFajlBetoltesException("UGYFELFAJL_BETOLTES_SIKERTELEN");
            }

            // Points at the current user's local database, not at one named in the file.
            _adatbazisAllomanyEleresiUtvonala = string.Format("{0}\\{1}", AdatbazisManager.AdatbazisKonyvtarPath, aktualisFelhasznalo.AdatFajl);

            using (UnitOfWorkGlobalDb unit = new UnitOfWorkGlobalDb())
            {
                using (UnitOfWorkLocalDb unitLocal = new UnitOfWorkLocalDb(_adatbazisAllomanyEleresiUtvonala))
                {
                    manager.LoadOldIrData(unitLocal);
                    
                    // The flag is cleared both on the passed entity and on the stored record, so
                    // the caller's object matches what is committed to the global database.
                    aktualisFelhasznalo.UgyfelfajlImportKell = 0;
                    unit.Felhasznalok.GetFelhasznalo(aktualisFelhasznalo.Id).UgyfelfajlImportKell = 0;
                    
                    unit.Commit();
                }

            }
        }

        /// <summary>
        /// Registers a user that is not yet in the global database, from a file that may need the
        /// key to be read, and creates a fresh local database for it.
        /// </summary>
        public void UjUgyfelRegisztracio(string ugyfelFajl, string kulcs, bool bOnlineMode, int iRagszamBetoltMaxElteres, int iRagszamBetoltOfflineMaxElteres)
        {
            // The logging setting is switched off for the import and restored in finally, so it
            // returns to its earlier value even when an exception leaves the method.
            var logChangesDuringSave = Config.Database.LogChangesDuringSave;
            Config.Database.LogChangesDuringSave = false;
            try
            {
                _ugyfelFajl = UgyfelFajlBeolvasas(ugyfelFajl, kulcs);
                IrasvedettAdatManager manager = new IrasvedettAdatManager(_ugyfelFajl);
                FelhasznaloEntity felhasznalo = manager.GetFelhasznalo();

                if (!IsFelhasznaloValid(felhasznalo))
                {
                    throw new UgyfelFajlBetoltesException("UGYFELFAJL_BETOLTES_SIKERTELEN");
                }

                using (UnitOfWorkGlobalDb unit = new UnitOfWorkGlobalDb())
                {
                    FelhasznaloEntity id = unit.Felhasznalok.ListFelhasznalok().FirstOrDefault(f => f.Azonosito == felhasznalo.Azonosito);
                    // No stored user has this Azonosito, so a new local database is created at the
                    // path built from the file's AdatFajl and then filled.
                    if (id == null)
                    {
                        _adatbazisAllomanyEleresiUtvonala = string.Format("{0}\\{1}", AdatbazisManager.AdatbazisKonyvtarPath, felhasznalo.AdatFajl);
                        _adatbazisManager.CreateNewLocalDatabse(_adatbazisAllomanyEleresiUtvonala, true);

                        using (UnitOfWorkLocalDb unitLocal = new UnitOfWorkLocalDb(_adatbazisAllomanyEleresiUtvonala))
                        {
                            manager.LoadGlobalData(ugyfelFajl);
                            unit.Felhasznalok.AddFelhasznalo(felhasznalo);

                            IrasvedettAdatEntity irasvedettadat = manager.LoadLocalData(unitLocal, ugyfelFajl, bOnlineMode, iRagszamBetoltMaxElteres, iRagszamBetoltOfflineMaxElteres);
                            manager.ErvennyesegKezeles(unitLocal, irasvedettadat);
                            // Appends the TA_UGYFEL_ADATOK token to the comma-separated Tartalom
                            // list: an empty list becomes "TA_UGYFEL_ADATOK", and "X" becomes
                            // "X,TA_UGYFEL_ADATOK".
                            irasvedettadat.Tartalom += string.IsNullOrEmpty(irasvedettadat.Tartalom) ? "TA_UGYFEL_ADATOK" : ",TA_UGYFEL_ADATOK";

                            // Local data is committed first, then the new user is committed to the
                            // global database.
                            unitLocal.Commit();
                            unit.Commit();
                        }
                    }
                    else
                    {
                        // The user exists, and a match on AktivaciosKod as well sends the file and
                        // its .ckk companion into that user's TorzsKonyvtarPath with an M prefix
                        // before the failure is still reported. For example, a.xml becomes Ma.xml
                        // and a.xml.ckk becomes Ma.xml.ckk. File.Copy does not overwrite, so an
                        // existing target or a missing .ckk throws an IO exception instead of this
                        // code.
                        FelhasznaloEntity nevAlapjan = unit.Felhasznalok.ListFelhasznalok().FirstOrDefault(f => f.Azonosito == felhasznalo.Azonosito && f.AktivaciosKod == felhasznalo.AktivaciosKod);
                        if (nevAlapjan != null)
                        {
                            FileInfo info = new FileInfo(ugyfelFajl);
                            File.Copy(ugyfelFajl, Path.Combine(id.TorzsKonyvtarPath, string.Format("M{0}", info.Name)));
                            File.Copy(string.Format("{0}.ckk", ugyfelFajl), Path.Combine(id.TorzsKonyvtarPath, string.Format("M{0}.ckk", info.Name)));
                            throw new UgyfelFajlBetoltesException("UGYFEL_FAJL_MAR_LETEZO_UGYFEL");
                        }

                        // A matching Azonosito with a different AktivaciosKod gets its own code,
                        // and nothing is copied.
                        throw new UgyfelFajlBetoltesException("UGYFEL_FAJL_MAR_LETEZO_UGYFEL_DIFF_CODE");
                    }
                }
            }
            finally
            {
                Config.Database.LogChangesDuringSave = logChangesDuringSave;
            }
        }

        /// <summary>
        /// A user passes only if it is not null and its UgyfelKod has exactly three characters;
        /// "AB" or "ABCD" is logged and rejected.
        /// </summary>
        private bool IsFelhasznaloValid(FelhasznaloEntity felhasznalo)
        {
            if (felhasznalo == null)
            {
                return false;
            }

            if (String.IsNullOrEmpty(felhasznalo.UgyfelKod) || felhasznalo.UgyfelKod.Length != 3)
            {
                Logic.Common.Logolas.Instance.Error("Hibás ügyféladat: ügyfélkód nincs megadva, vagy nem 3 karakter!");
                return false;
            }
            
            return true;
        }

        /// <summary>
        /// Result of UgyfelFajlBetoltes: NE_TOROLD only when the file targets a newer program
        /// version, and TOROLHETO on every other normal return.
        /// </summary>
        public enum Teendo
        {
            TOROLHETO,
            NE_TOROLD
        }

        /// <summary>
        /// Loads a file for the logged-in user into the local database at
        /// _adatbazisAllomanyEleresiUtvonala. A registration method must have set that path on this
        /// instance first.
        /// </summary>
        public Teendo UgyfelFajlBetoltes(string ugyfelFajl, string kulcs, bool bOnlineMode, int iRagszamBetoltMaxElteres, int iRagszamBetoltOfflineMaxElteres)
        {
            var logChangesDuringSave = Config.Database.LogChangesDuringSave;
            Config.Database.LogChangesDuringSave = false;
            try
            {
                _ugyfelFajl = UgyfelFajlBeolvasas(ugyfelFajl, kulcs);

                var manager = new IrasvedettAdatManager(_ugyfelFajl);
                // A min_cik_verzio above the running version stops the load before any database is
                // touched.
                if (UpdateManager.Instance.IsGreaterThanCurrentVersion(manager.min_cik_verzio))
                {
                    Common.Logolas.Instance.InfoFormat("Ügyfélfájl következő szoftver verzióra vonatkozik, betöltése elmarad: {0}", ugyfelFajl);
                    return Teendo.NE_TOROLD;
                }

                // If VanUjabbMarBetoltve reports that a newer file is already loaded, the method
                // returns without loading anything.
                if (manager.VanUjabbMarBetoltve(ugyfelFajl))
                {
                    Common.Logolas.Instance.InfoFormat("Ügyfélfájl régebbi, mint az adatbázisba betöltött utolsó. A fájl törlésre kerül, betöltése elmarad: {0}", ugyfelFajl);
                    return Teendo.TOROLHETO;
                }

                FelhasznaloEntity felhasznalo = manager.GetFelhasznalo();
                // A file without a user skips the local load, and only its global data is loaded
                // below.
                if (felhasznalo != null)
                {
                    if (FelhasznaloEntity.AktualisFelhasznalo.Azonosito == felhasznalo.Azonosito)
                    {
                        // Any failure inside, including the validation exception, is logged and
                        // rethrown with the generic failure code. The user mismatch below sits
                        // outside this try and keeps its own code.
                        try
                        {
                            if (!IsFelhasznaloValid(felhasznalo))
                            {
                                throw new UgyfelFajlBetoltesException("UGYFELFAJL_BETOLTES_SIKERTELEN");
                            }

                            using (UnitOfWorkLocalDb unitLocal = new UnitOfWorkLocalDb(_adatbazisAllomanyEleresiUtvonala))
                            {
                                IrasvedettAdatEntity irasvedettadat = manager.LoadLocalData(unitLocal, ugyfelFajl, bOnlineMode, iRagszamBetoltMaxElteres, iRagszamBetoltOfflineMaxElteres);
                                // When the name, KulfoldiAdoAlany or AktivaciosKod changed, the
                                // stored user is updated and replaces the static
                                // AktualisFelhasznalo. This global commit happens before the local
                                // one, so a later failure in ErvennyesegKezeles or
                                // unitLocal.Commit leaves the user change saved.
                                if (felhasznalo.FelhasznaloNev != FelhasznaloEntity.AktualisFelhasznalo.FelhasznaloNev
                                    || felhasznalo.KulfoldiAdoAlany != FelhasznaloEntity.AktualisFelhasznalo.KulfoldiAdoAlany
                                    || felhasznalo.AktivaciosKod != FelhasznaloEntity.AktualisFelhasznalo.AktivaciosKod)
                                {
                                    irasvedettadat.Tartalom += string.IsNullOrEmpty(irasvedettadat.Tartalom) ? "TA_UGYFEL_ADATOK" : ",TA_UGYFEL_ADATOK";
                                    using (UnitOfWorkGlobalDb unit = new UnitOfWorkGlobalDb())
                                    {
                                        FelhasznaloEntity adatbazisFelhasznalo = unit.Felhasznalok.GetFelhasznalo(FelhasznaloEntity.AktualisFelhasznalo.Id);
                                        adatbazisFelhasznalo.KulfoldiAdoAlany = felhasznalo.KulfoldiAdoAlany;
                                        adatbazisFelhasznalo.FelhasznaloNev = felhasznalo.FelhasznaloNev;
                                        adatbazisFelhasznalo.AktivaciosKod = felhasznalo.AktivaciosKod;
                                        FelhasznaloEntity.AktualisFelhasznalo = adatbazisFelhasznalo;

                                        unit.Commit();
                                    }
                                }

                                manager.ErvennyesegKezeles(unitLocal, irasvedettadat);
                                unitLocal.Commit();
                            }
                        }
                        catch (Exception exc)
                        {
                            Logic.Common.Logolas.Instance.Error(exc);
                            throw new UgyfelFajlBetoltesException("UGYFELFAJL_BETOLTES_SIKERTELEN");
                        }
                    }
                    else
                    {
                        throw new UgyfelFajlBetoltesException("UGYFEL_NEM_EGYEZIK_A_BEJELNTKEZETT_UGYFELELL");
                    }
                }

                // Runs for every file that got this far, whether or not it contains a user.
                manager.LoadGlobalData(ugyfelFajl);

                Common.Logolas.Instance.InfoFormat("Ügyfélfájl betöltése lezárult: {0}", ugyfelFajl);
            }
            finally
            {
                Config.Database.LogChangesDuringSave = logChangesDuringSave;
            }
            return Teendo.TOROLHETO;
        }

        /// <summary>
        /// Reads the file as Windows-1250 text and parses it as XML. Only when that parse fails and
        /// a key is given does it decrypt the file with Sickratizer and parse the result. Any read,
        /// decrypt or parse problem is logged and ends in the failure exception, so callers never
        /// receive null.
        /// </summary>
        private XmlDocument UgyfelFajlBeolvasas(String ugyfelFajl, string kulcs = null)
        {
            XmlDocument document;
            try
            {
                string filetext = File.ReadAllText(ugyfelFajl, Encoding.GetEncoding("Windows-1250"));
                document = this.GetXmlFromString(filetext);

                if (!string.IsNullOrEmpty(kulcs) && document == null)
                {
                    filetext = Sickratizer.Instance.Decrypt(ugyfelFajl, kulcs);
                    document = this.GetXmlFromString(filetext);
                }
            }
            catch (Exception exc)
            {
                Logic.Common.Logolas.Instance.Error(String.Format("Ügyfélfájl hiba: {0}", ugyfelFajl), exc);
                document = null;
            }
            
            if (document == null)
            {
                throw new UgyfelFajlBetoltesException("UGYFEL_FAJL_BETOLTES_SIKERTELEN");
            }

            return document;
        }

        /// <summary>
        /// Returns null instead of throwing when the text is not well-formed XML;
        /// UgyfelFajlBeolvasas uses that null to decide whether to try decryption.
        /// </summary>
        private XmlDocument GetXmlFromString(string pText)
        {
            XmlDocument document = new XmlDocument();
            try
            {
                document.LoadXml(pText);
                return document;
            }
            catch
            {
                return null;
            }
        }
    }
}
