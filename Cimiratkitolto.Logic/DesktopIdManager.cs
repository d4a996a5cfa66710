/*
 * Provides a per-installation identifier kept in two stores, the global database settings and the
 * executable's appSettings, both under DESKTOPID. A single lazily created instance reconciles the
 * stores on the first GetDesktopId call and caches the result in _desktopId for later calls. The
 * database value wins, a config value is copied into an empty database, and when both are missing
 * a new GUID is written to both. Any store failure is logged and surfaces as an
 * ApplicationException.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic.Common;
using System;
using System.Configuration;

namespace Cimiratkitolto.Logic
{
    public class DesktopIdManager
    {
        private static readonly DesktopIdManager _instance = new DesktopIdManager();

        /// <summary>
        /// Set only after Init finishes without an exception, so a failed attempt leaves it false
        /// and the next GetDesktopId call runs the whole reconciliation again.
        /// </summary>
        private bool IsInitialized = false;
        private string _desktopId = null;

        private DesktopIdManager()
        {
        }

        public static DesktopIdManager Instance => _instance;

        public string DesktopId => _desktopId;

        public static string GetDesktopId()
        {
            if (!DesktopIdManager.Instance.IsInitialized)
            {
                DesktopIdManager.Instance.Init();
            }

            // After a successful Init, _desktopId is non-null, since every branch assigns a
            // database value, a config value or a fresh GUID.
            return _instance.DesktopId;
        }

        private void Init()
        {
            try
            {
                string desktopIdDb = GetIdFromDatabase();
                // Both stores are read before deciding, and either read may throw into the catch
                // below before anything is written.
                string desktopIdCfg = GetIdFromAppCfg();

                if (desktopIdDb == null)
                {
                    if (desktopIdCfg == null)
                    {
                        /* Korábban nem volt Desktop ID.
                         * - generálunk egyet és mentjük az adatbázisba és a konfigba is. */
                        _desktopId = GenerateDesktopId();
                        // The database is written before the config, so if the config write fails
                        // the database already holds the ID and the next attempt takes the
                        // database branch.
                        SaveIdToDatabase(_desktopId);
                        SaveIdToAppCfg(_desktopId);
                    }
                    else
                    {
                        /* Nincs az ADB-ben,
                         * de van a konfigban.
                         * - elmentjük a konfigban talált Desktop ID-t az adatbázisba. */
                        _desktopId = desktopIdCfg;
                        SaveIdToDatabase(_desktopId);
                    }
                }
                else
                {
                    /* Van az ADB-ben.
                       - másoljuk a konfigba.*/
                    _desktopId = desktopIdDb;

                    // A missing config entry (null) compares unequal to the database value, so the
                    // config gets written; an equal value skips the file save.
                    if (string.Compare(desktopIdDb, desktopIdCfg, StringComparison.InvariantCulture) != 0)
                    {
                        SaveIdToAppCfg(_desktopId);
                    }
                }

                Logolas.Instance.Info("Desktop ID ellenőrizve/generálva.");
            }
            catch (Exception ex)
            {
                Logolas.Instance.Fatal("Nem sikerült a Desktop ID megállapítása!", ex);
                // Wraps every failure, including rethrown store errors, so callers see one
                // exception type with the cause as InnerException.
                throw new ApplicationException("Nem sikerült a Desktop ID megállapítása!", ex);
            }

            IsInitialized = true;
        }

        private string GenerateDesktopId()
        {
            return Guid.NewGuid().ToString();
        }

        private string GetIdFromDatabase()
        {
            try
            {
                using (UnitOfWorkGlobalDb uow = new UnitOfWorkGlobalDb())
                {
                    return uow.Beallitasok.GetErtek<string>("DESKTOPID", null);
                }
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Nem sikerült a Desktop ID kiolvasása az adatbázisból!", ex);
                throw;
            }
        }

        private void SaveIdToDatabase(string desktopIdKulcs)
        {
            if (desktopIdKulcs == null) throw new ArgumentNullException("desktopIdKulcs");

            try
            {
                using (UnitOfWorkGlobalDb uow = new UnitOfWorkGlobalDb())
                {
                    uow.Beallitasok.InsertOrUpdate("DESKTOPID", desktopIdKulcs);
                    uow.Commit();
                }
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Nem sikerült a Desktop ID mentése az adatbázisba!", ex);
                throw;
            }
        }

        private string GetIdFromAppCfg()
        {
            try
            {
                var config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
                var setting = config.AppSettings.Settings["DESKTOPID"];

                if (setting == null)
                {
                    return null;
                }
                else
                {
                    // An entry that exists but is empty comes back as an empty string, which Init
                    // treats as a present ID rather than a missing one.
                    return setting.Value;
                }
            }
            catch (NullReferenceException)
            {
                // A NullReferenceException is treated as no entry and returns null without
                // logging; other errors are logged and rethrown.
                return null;
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Nem sikerült a Desktop ID kiolvasása a konfigurációból!", ex);

                throw;
            }
        }

        private void SaveIdToAppCfg(string id)
        {
            if (id == null) throw new ArgumentNullException("id");

            try
            {
                var config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
                var setting = config.AppSettings.Settings["DESKTOPID"];

                if (setting == null)
                {
                    config.AppSettings.Settings.Add("DESKTOPID", id);
                }
                else
                {
                    setting.Value = id;
                }
                // Modified mode writes only the changed settings to the executable's .config file.
                config.Save(ConfigurationSaveMode.Modified);

                // Drops the cached appSettings section so later ConfigurationManager.AppSettings
                // reads see the value just saved.
                ConfigurationManager.RefreshSection("appSettings");
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Nem sikerült a Desktop ID mentése a konfigurációba!", ex);

                throw;
            }
        }
    }
}
