/*
 * Holds the single Application instance. It gives the current user, the local and global database
 * paths and signature image paths under Infrastructure.ApplicationInstallPath. It also exposes the
 * configured version and methods to record that version in the global database and to migrate the
 * local one. Paths are rebuilt on every read, while the version is read once from the exe config
 * and cached.
 */
using System;
using System.Configuration;
using System.IO;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.DataRepository.Migracio;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
    public class Application
    {
        public event System.EventHandler NeedFocus;

        /// <summary>
        /// Created by the static initializer; the private constructor keeps Current as the only
        /// instance.
        /// </summary>
        private static readonly Application _current = new Application();
        private string _verzio;

        private Application()
        {
        }

        public static Application Current
        {
            get
            {
                return _current;
            }
        }

        public FelhasznaloEntity AktualisFelhasznalo => FelhasznaloEntity.AktualisFelhasznalo;

        /// <summary>
        /// Evaluated on each read, so it follows whichever user is current at that moment.
        /// </summary>
        public string LokalisAdatbazisFajl => $@"{Infrastructure.ApplicationInstallPath}\adatbazisok\{AktualisFelhasznalo.AdatFajl}";

        public string GlobalisAdatbazisFajlNev => "Global.dat";

        public string GlobalisAdatbazisFajl => $@"{Infrastructure.ApplicationInstallPath}\{GlobalisAdatbazisFajlNev}";

        /// <summary>
        /// Checks .jpg, then .jpeg, then .png and returns the first path that exists. For example,
        /// with both 42.jpg and 42.png present, the .jpg path wins. With none present the result is
        /// an empty string rather than null.
        /// </summary>
        public string AlairaskepFilePath(string megallapodasId)
        {
            if (File.Exists(Infrastructure.ApplicationInstallPath + @"\alairasok\" + megallapodasId + ".jpg"))
            {
                return Infrastructure.ApplicationInstallPath + @"\alairasok\" + megallapodasId + ".jpg";
            }
            else if (File.Exists(Infrastructure.ApplicationInstallPath + @"\alairasok\" + megallapodasId + ".jpeg"))
            {
                return Infrastructure.ApplicationInstallPath + @"\alairasok\" + megallapodasId + ".jpeg";
            }
            else if (File.Exists(Infrastructure.ApplicationInstallPath + @"\alairasok\" + megallapodasId + ".png"))
            {
                return Infrastructure.ApplicationInstallPath + @"\alairasok\" + megallapodasId + ".png"; 
            }
            else
            {
                return "";
            }
        }

        public string Verzio
        {
            get
            {
                // The exe config must contain a "version" app setting; otherwise the indexer
                // yields null and reading Value throws.
                if (_verzio == null)
                {
                    var configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
                    _verzio = configuration.AppSettings.Settings["version"].Value;
                }

                return _verzio;
            }
        }

        public void VerzioRegisztralasAdatbazisba()
        {
            var current = Verzio;
            using (var uow = new UnitOfWorkGlobalDb())
            {
                var dbValue = uow.Beallitasok.GetErtek("Verzio", "");
                // The row is written only when the stored value differs, yet Commit runs in both
                // cases.
                if (current != dbValue)
                {
                    uow.Beallitasok.InsertOrUpdate("Verzio", current);
                }

                uow.Commit();
            }
        }
        
        public string Migracio(bool testOnly)
        {
            var migracioManager = new MigracioManager(AktualisFelhasznalo.AdatFajl, GlobalisAdatbazisFajlNev);
            // testOnly goes straight to the manager and its result string is returned unchanged.
            var result = migracioManager.LokalisAdatbazisMigralasa(testOnly);

            return result;
        }

        public void OnNeedFocus()
        {
            // Raised with this instance as sender and empty args; nothing happens when no handler
            // is attached.
            if (NeedFocus != null)
                NeedFocus(this, System.EventArgs.Empty);
        }
    }
}
