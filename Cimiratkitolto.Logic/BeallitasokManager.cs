/*
 * Reads and writes the application's settings as key–value pairs through the Beallitasok
 * repository of two separate stores, a local one (UnitOfWorkLocalDb) and a global one
 * (UnitOfWorkGlobalDb), and maps them onto the Model setting objects. Each Get method opens a unit
 * of work, reads every key with a default passed alongside it, and returns a filled object. Each
 * Save method writes the same keys back as strings and finishes with a single Commit. The basic
 * settings and the two shipment import layouts are cached in static fields, so every instance of
 * the manager shares them. The file also builds the HTML body of the notification e-mail from a
 * template and a shipment list, and parses stored window-size and parcel-size strings.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using Cimiratkitolto.Logic.Common;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Has no state of its own beyond constant keys and folder paths; the only shared state is the
    /// static caches and the multi-user flag, which persist across instances because they are
    /// static.
    /// </summary>
    public class BeallitasokManager : IDisposable
    {
        /// <summary>
        /// Relative folder suffixes appended to Model.Infrastructure.ApplicationInstallPath when
        /// the basic settings are built; they begin with a backslash, so the install path is
        /// expected to have no trailing separator.
        /// </summary>
        private const string UserUgyfelfajl = @"\USER\UGYFEL";
        private const string UserArchive = @"\USER\ARCHIVE";
        private const string UserBackup = @"\USER\BACKUP";

        /// <summary>
        /// Default value of ALAPBEALL_KULONSZOLGALTATASOK: 18 entries separated by '#', each a code
        /// and a value split by ';', all of them set to 0. GetAlapbeallitasok splits this on '#'
        /// into one list element per entry.
        /// </summary>
        private const string KulonszolgaltatasokAlapertelmezettErtekei = "K_BER;0#K_ALA;0#K_RLC;0#K_LEZ;0#K_SKZ;0#K_TER;0#K_EKE;0#K_MSZ;0#K_ESZ;0#K_AAA;0#K_AAT;0#K_ZSK;0#K_TOR;0#K_TEV;0#K_DOK;0#K_IDO;0#K_EXT;0#K_KNY;0";
        /// <summary>
        /// Process-wide cache of the basic settings; it is filled only in single-user mode and
        /// stays null in multi-user mode, so that in multi-user mode every call rereads the stores.
        /// </summary>
        static Alapbeallitasok _alapbeallitasok;
        /// <summary>
        /// Caches of the domestic and international shipment import layouts; they are filled on
        /// first read and replaced by the matching Save method, and nothing else in this class
        /// clears them.
        /// </summary>
        static KuldemenyImportSzerkezet _kuldemenyImportSzerkezet;
        static NemzetkoziKuldemenyImportSzerkezet _nemzetkoziKuldemenyImportSzerkezet;
        /// <summary>
        /// Prefix put in front of the domestic key names to form the international variants, for
        /// example "nemzetkozi_partner_exp_filenev".
        /// </summary>
        private const string nemzetkozi_elotag = "nemzetkozi_";

        /// <summary>
        /// Default auto-import folders under the root of the system drive: GetPathRoot of the
        /// system directory gives the drive root, for example "C:\", which yields
        /// "C:\Cimiratkitolto\Import\Import fajlok". The separator is appended first so that
        /// GetPathRoot still has a full path to work on.
        /// </summary>
        private string CimiratkitoltoImportImportFajlok = $"{Path.GetPathRoot(Environment.SystemDirectory + Path.DirectorySeparatorChar)}Cimiratkitolto\\Import\\Import fajlok";
        private string CimiratkitoltoImportImportaltFajlok = $"{Path.GetPathRoot(Environment.SystemDirectory + Path.DirectorySeparatorChar)}Cimiratkitolto\\Import\\Importalt fajlok";
        private string CimiratkitoltoImportHibasImportFajlok = $"{Path.GetPathRoot(Environment.SystemDirectory + Path.DirectorySeparatorChar)}Cimiratkitolto\\Import\\Hibas import fajlok";        

        /// <summary>
        /// Backing field of IsMultiUser; null until the setter runs, and the getter reads null as
        /// false.
        /// </summary>
        private static bool? _isMultiUser = null;

        #region Alapbeállítások

        /// <summary>
        /// Returns the basic settings, taking local keys from the local store and the multi-user,
        /// host-machine and last-automatic-backup keys from the global store. In single-user mode
        /// the result is cached, and later calls return that same object rather than a copy, so a
        /// caller that changes it changes what other callers see.
        /// </summary>
        public Alapbeallitasok GetAlapbeallitasok()
        {
            // The cache is non-null only if a previous read or save ran in single-user mode, so
            // this early return never happens in multi-user mode.
            if (_alapbeallitasok != null)
            {
                return _alapbeallitasok;
            }

            Alapbeallitasok alapbeallitasok = new Alapbeallitasok();
            // All reads below pass a default alongside each key, so a key that has never been
            // saved yields values such as 30 days for archiving or "UV_AT" for the
            // cash-on-delivery handling.
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                alapbeallitasok.SzallitasiDij = repo.GetErtek("ALAPBEALL_SZALLDIJ", false);
                alapbeallitasok.UtolsoTomeg = repo.GetErtek("ALAPBEALL_UTOLSOTOMEG", 0);
                alapbeallitasok.UtanvetelKezelese = repo.GetErtek("ALAPBEALL_UVKEZ", "UV_AT");
                alapbeallitasok.SzallitmanyEgyuttesKezbesitese = repo.GetErtek("ALAPBEALL_SZALLEGYUTT", true);
                alapbeallitasok.OrzesiIdo = repo.GetErtek("ALAPBEALL_ORZIDO", "5");
                // The stored services string is expected in the same '#'-separated "code;value"
                // form as the default constant.
                string kulonszolgaltatasok = repo.GetErtek("ALAPBEALL_KULONSZOLGALTATASOK", KulonszolgaltatasokAlapertelmezettErtekei);
                // Entries for K_KNY and K_EXT are appended with value 0 when the stored string
                // lacks them, K_KNY first. For example, a stored "" becomes "#K_KNY;0#K_EXT;0",
                // which splits into an empty first element followed by the two new entries;
                // SavAlapbeallitasok later drops empty elements.
                if (!kulonszolgaltatasok.Contains("#K_KNY"))
                {
                    kulonszolgaltatasok = $"{kulonszolgaltatasok}#K_KNY;0";
                }
                if (!kulonszolgaltatasok.Contains("#K_EXT"))
                {
                    kulonszolgaltatasok = $"{kulonszolgaltatasok}#K_EXT;0";
                }
                // The list holds the raw "code;value" strings; parsing of code and value is left
                // to the consumer.
                alapbeallitasok.Kulonszolgaltatasok = kulonszolgaltatasok.Split('#').ToList();
                alapbeallitasok.Ugyfeladat1 = repo.GetErtek("ALAPBEALL_UGYFELADAT1", true);
                alapbeallitasok.Ugyfeladat2 = repo.GetErtek("ALAPBEALL_UGYFELADAT2", true);
                alapbeallitasok.AutomatikusTomeg = repo.GetErtek("ALAPBEALL_AUTOTOMEG", false);
                alapbeallitasok.TertivevenyNyomtatasa = repo.GetErtek("ALAPBEALL_TERTIVEVENY", true);
                alapbeallitasok.CsokkentettCimEllenorzes = repo.GetErtek("ALAPBEALL_CSOKKENTETTCIMELLENORZES", false);
                alapbeallitasok.PartnertorzsEpites = repo.GetErtek("ALAPBEALL_PARTNERTORZSEPITES", true);
                alapbeallitasok.ArchivalasXNaponta = repo.GetErtek("ALAPBEALL_ARCHIVALASXNAPONTA", 30);
                // The archive, backup and client-file folders are not read from the store; they
                // are rebuilt on every uncached read from the install path and the constants
                // above.
                alapbeallitasok.ArchivMappa = $"{Model.Infrastructure.ApplicationInstallPath}{UserArchive}";
                alapbeallitasok.ArchivalasXNapnalRegebbiekre = repo.GetErtek("ALAPBEALL_ARCHIVALASXNAPNALREGEBBIEKRE", 100);
                alapbeallitasok.BiztonsagiMentesXNaponta = repo.GetErtek("ALAPBEALL_BIZTONSAGIMENTESXNAPONTA", 30);
                alapbeallitasok.BiztonsagiMentesMappa = $"{Model.Infrastructure.ApplicationInstallPath}{UserBackup}";
                alapbeallitasok.UgyfelfileokMappa = $"{Model.Infrastructure.ApplicationInstallPath}{UserUgyfelfajl}";
                // When no last-archiving time is stored, the current time is used, so a first run
                // looks as if it had just archived.
                alapbeallitasok.UtolsoArchivalasIdopontja = repo.GetErtek("ALAPBEALL_ARCHIVALASUTOLSOIDOPONTJA", DateTime.Now);
                alapbeallitasok.EUtDijFelar = repo.GetErtek("ALAPBEALL_EUTDIJ", 0.0);
                alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport = repo.GetErtek("ALAPBEALL_ALAPERTELMEZETTKULONSZOLGALTATASOKIMPORT", false);

                // The three auto-import folders fall back to the system-drive paths held in the
                // instance fields.
                alapbeallitasok.AutoImportBemMappa = repo.GetErtek("ALAPBEALL_AUTOIMPORTBEMMAPPA", CimiratkitoltoImportImportFajlok);
                alapbeallitasok.AutoImportKimMappa = repo.GetErtek("ALAPBEALL_AUTOIMPORTKIMMAPPA", CimiratkitoltoImportImportaltFajlok);
                alapbeallitasok.AutoImportHibaMappa = repo.GetErtek("ALAPBEALL_AUTOIMPORTHIBAMAPPA", CimiratkitoltoImportHibasImportFajlok);

                // NetCsomagDijazas is set to "0" here and is not read from the store, although
                // SavAlapbeallitasok writes it under ALAPBEALL_NETCSOMAG_DIJAZAS_BEALL.
                alapbeallitasok.NetCsomagDijazas = "0";
                alapbeallitasok.AutoJegyzekExport = repo.GetErtek("ALAPBEALL_AUTO_JEGYZEK_EXPORT", false);
                alapbeallitasok.AutoJegyzekExportMappa = repo.GetErtek("ALAPBEALL_AUTO_JEGYZEK_EXPORT_MAPPA", "");
            }


            // These three values live in the global store, so they are read in a second unit of
            // work after the local one has been disposed.
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                // DateTime.MinValue is the "never" marker for the last automatic backup;
                // SavAlapbeallitasok does not write the key while the value is still MinValue.
                alapbeallitasok.UtolsoAutomatikusBiztonsagimentesIdopontja = repo.GetErtek("ALAPBEALL_AUTOMATIKUSBIZTONSAGIMENTESUTOLSOIDOPONTJA", DateTime.MinValue);
                alapbeallitasok.TobbFelhasznalosUzemmod = repo.GetErtek("IS_MULTI_USER", false);
                alapbeallitasok.HostMachineName = repo.GetErtek("ALAPBEALL_HOST_MACHINE_NAME", string.Empty);
            }
            // The object is cached only when TobbFelhasznalosUzemmod is false; in multi-user mode
            // the cache is cleared so that changes made by other users are picked up on the next
            // call.
            _alapbeallitasok = alapbeallitasok.TobbFelhasznalosUzemmod ? null : alapbeallitasok;
            return alapbeallitasok;
        }

        /// <summary>
        /// Writes the basic settings to the local store and the multi-user, host-name and
        /// backup-time keys to the global store, in two separate commits, so a failure in the
        /// second leaves the local part already committed. Kulonszolgaltatasok must not be null,
        /// because it is enumerated.
        /// </summary>
        public void SavAlapbeallitasok(Alapbeallitasok alapbeallitasok)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                // Booleans are stored with bool.ToString ("True"/"False"), while the numbers and
                // the archive time use the invariant culture, so the stored text does not depend
                // on the machine's regional settings.
                repo.InsertOrUpdate("ALAPBEALL_SZALLDIJ", alapbeallitasok.SzallitasiDij.ToString());
                // An empty or null value is replaced by the same default that GetAlapbeallitasok
                // uses, so a blank field in the object does not clear the setting.
                repo.InsertOrUpdate("ALAPBEALL_UVKEZ", string.IsNullOrEmpty(alapbeallitasok.UtanvetelKezelese) ? "UV_AT" : alapbeallitasok.UtanvetelKezelese);
                repo.InsertOrUpdate("ALAPBEALL_UTOLSOTOMEG", alapbeallitasok.UtolsoTomeg.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("ALAPBEALL_SZALLEGYUTT", alapbeallitasok.SzallitmanyEgyuttesKezbesitese.ToString());
                repo.InsertOrUpdate("ALAPBEALL_ORZIDO", string.IsNullOrEmpty(alapbeallitasok.OrzesiIdo) ? "5" : alapbeallitasok.OrzesiIdo);
                repo.InsertOrUpdate("ALAPBEALL_UGYFELADAT1", alapbeallitasok.Ugyfeladat1.ToString());
                repo.InsertOrUpdate("ALAPBEALL_UGYFELADAT2", alapbeallitasok.Ugyfeladat2.ToString());
                repo.InsertOrUpdate("ALAPBEALL_AUTOTOMEG", alapbeallitasok.AutomatikusTomeg.ToString());
                repo.InsertOrUpdate("ALAPBEALL_TERTIVEVENY", alapbeallitasok.TertivevenyNyomtatasa.ToString());
                repo.InsertOrUpdate("ALAPBEALL_CSOKKENTETTCIMELLENORZES", alapbeallitasok.CsokkentettCimEllenorzes.ToString());
                repo.InsertOrUpdate("ALAPBEALL_PARTNERTORZSEPITES", alapbeallitasok.PartnertorzsEpites.ToString());
                repo.InsertOrUpdate("ALAPBEALL_ARCHIVALASXNAPONTA", alapbeallitasok.ArchivalasXNaponta.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("ALAPBEALL_ARCHIVALASXNAPNALREGEBBIEKRE", alapbeallitasok.ArchivalasXNapnalRegebbiekre.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("ALAPBEALL_BIZTONSAGIMENTESXNAPONTA", alapbeallitasok.BiztonsagiMentesXNaponta.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("ALAPBEALL_ARCHIVALASUTOLSOIDOPONTJA", alapbeallitasok.UtolsoArchivalasIdopontja.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("ALAPBEALL_EUTDIJ", alapbeallitasok.EUtDijFelar.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("ALAPBEALL_ALAPERTELMEZETTKULONSZOLGALTATASOKIMPORT", alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport.ToString());
                repo.InsertOrUpdate("ALAPBEALL_AUTOIMPORTBEMMAPPA", alapbeallitasok.AutoImportBemMappa);
                repo.InsertOrUpdate("ALAPBEALL_AUTOIMPORTKIMMAPPA", alapbeallitasok.AutoImportKimMappa);
                repo.InsertOrUpdate("ALAPBEALL_AUTOIMPORTHIBAMAPPA", alapbeallitasok.AutoImportHibaMappa);

                repo.InsertOrUpdate("ALAPBEALL_NETCSOMAG_DIJAZAS_BEALL", alapbeallitasok.NetCsomagDijazas);
                repo.InsertOrUpdate("ALAPBEALL_AUTO_JEGYZEK_EXPORT_MAPPA", alapbeallitasok.AutoJegyzekExportMappa);
                repo.InsertOrUpdate("ALAPBEALL_AUTO_JEGYZEK_EXPORT", alapbeallitasok.AutoJegyzekExport.ToString());

                // Rejoins the service entries with '#', skipping empty strings. For example,
                // ["K_BER;1", "", "K_ALA;0"] gives "K_BER;1#K_ALA;0#", and the trim below removes
                // the final '#'.
                string kulonszolgaltatasok = "";
                foreach (string s in alapbeallitasok.Kulonszolgaltatasok)
                {
                    if (s != "")
                    {
                        kulonszolgaltatasok += $"{s}#";
                    }
                }
                // TrimEnd removes every trailing '#', not just one; an empty list leaves the
                // string empty and stores "".
                if (kulonszolgaltatasok.EndsWith("#"))
                {
                    kulonszolgaltatasok = kulonszolgaltatasok.TrimEnd('#');
                }
                repo.InsertOrUpdate("ALAPBEALL_KULONSZOLGALTATASOK", string.IsNullOrEmpty(kulonszolgaltatasok) ? "" : kulonszolgaltatasok);

                // Commits all local writes together before the global store is opened.
                ctx.Commit();
            }

            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;

                // Writes the last automatic backup time only when it has been set, so saving an
                // object that still holds MinValue leaves the stored value untouched.
                if (alapbeallitasok.UtolsoAutomatikusBiztonsagimentesIdopontja > DateTime.MinValue)
                {
                    repo.InsertOrUpdate("ALAPBEALL_AUTOMATIKUSBIZTONSAGIMENTESUTOLSOIDOPONTJA", alapbeallitasok.UtolsoAutomatikusBiztonsagimentesIdopontja.ToString());
                }
                repo.InsertOrUpdate("IS_MULTI_USER", alapbeallitasok.TobbFelhasznalosUzemmod.ToString());
                repo.InsertOrUpdate("ALAPBEALL_HOST_MACHINE_NAME", alapbeallitasok.HostMachineName);
                // Updates the static flag, whose setter also switches LockManager, before the
                // global commit; if the commit fails, the in-memory flag has already changed.
                IsMultiUser = alapbeallitasok.TobbFelhasznalosUzemmod;

                ctx.Commit();
            }

          
            // Same caching rule as in GetAlapbeallitasok; in single-user mode the caller's own
            // object becomes the cache, without being reread from the stores.
            _alapbeallitasok = alapbeallitasok.TobbFelhasznalosUzemmod ? null : alapbeallitasok;

        }

        #endregion

        #region Címiratnyomtatási beállítások

        /// <summary>
        /// Reads the address-label printing settings from the local store into a new object on each
        /// call; nothing here is cached.
        /// </summary>
        public CimiratNyomtatasBeallitas GetCimiratNyomtatasBeallitas()
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                CimiratNyomtatasBeallitas cimiratNyomtatasBeallitas = new CimiratNyomtatasBeallitas();
                cimiratNyomtatasBeallitas.bEmail = repo.GetErtek("CIBEALL_EMAIL", true);
                cimiratNyomtatasBeallitas.bTelefon = repo.GetErtek("CIBEALL_TELEFON", true);
                cimiratNyomtatasBeallitas.bEmailCimzett = repo.GetErtek("CIBEALL_EMAIL_CIMZETT", true);
                cimiratNyomtatasBeallitas.bTelefonCimzett = repo.GetErtek("CIBEALL_TELEFON_CIMZETT", true);
                cimiratNyomtatasBeallitas.bUgyfeladat1 = repo.GetErtek("CIBEALL_UGYFELADAT1", true);
                cimiratNyomtatasBeallitas.bUgyfeladat2 = repo.GetErtek("CIBEALL_UGYFELADAT2", true);
                cimiratNyomtatasBeallitas.sCimiratMentesiUtvonal = repo.GetErtek("CIBEALL_CIMIRATMENTESIUTVONAL", @"C:\Címiratképek");
                cimiratNyomtatasBeallitas.bPDFFajlKeszitese = repo.GetErtek("CIBEALL_PDF", false);
                cimiratNyomtatasBeallitas.bEmailKuldes = repo.GetErtek("CIBEALL_EMAILKULDES", false);
                // Label types and layout are stored as integers and cast to EtikettTipus and
                // NyomtatvanyFormatuma; a stored number that matches no enum member is still cast
                // without error.
                cimiratNyomtatasBeallitas.sEtikettBeallitasokBal = (EtikettTipus)repo.GetErtek("CIBEALL_ETIKETTBAL", 0);
                cimiratNyomtatasBeallitas.sEtikettBeallitasok_SzabadszovegBal = repo.GetErtek("CIBEALL_ETIKETT_SZOVEGBAL", string.Empty);
                cimiratNyomtatasBeallitas.sEtikettBeallitasokJobb = (EtikettTipus)repo.GetErtek("CIBEALL_ETIKETTJOBB", 0);
                cimiratNyomtatasBeallitas.sEtikettBeallitasok_SzabadszovegJobb = repo.GetErtek("CIBEALL_ETIKETT_SZOVEGJOBB", string.Empty);
                cimiratNyomtatasBeallitas.sEtikettElhelyezkedese = (NyomtatvanyFormatuma)repo.GetErtek("CIBEALL_ETIKETT_HELYE", 0);
                cimiratNyomtatasBeallitas.iNormalUzletiX = repo.GetErtek("CIBEALL_NORMAL_UZLETI_X", 11);
                cimiratNyomtatasBeallitas.iNormalUzletiY = repo.GetErtek("CIBEALL_NORMAL_UZLETI_Y", 20);
                cimiratNyomtatasBeallitas.iNormalUzletiEltolas = repo.GetErtek("CIBEALL_NORMAL_UZLETI_ELTOLAS", 40);
                cimiratNyomtatasBeallitas.bAutomatikusNyomtatas = repo.GetErtek("CIBEALL_AUTOMATIKUS_NYOMTATAS", false);
                cimiratNyomtatasBeallitas.bAutomatikusNyomtatasBCR = repo.GetErtek("CIBEALL_AUTOMATIKUS_NYOMTATAS_BCR", true);
                cimiratNyomtatasBeallitas.bAlapertelmezettNyomtatoEngedelyezveCimiratA4 = repo.GetErtek("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_CIMIRATA4", false);
                cimiratNyomtatasBeallitas.bAlapertelmezettNyomtatoEngedelyezveCimiratA5 = repo.GetErtek("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_CIMIRATA5", false);
                cimiratNyomtatasBeallitas.bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek = repo.GetErtek("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_FELADOJEGYZEK", false);
                cimiratNyomtatasBeallitas.bAlapertelmezettNyomtatoEngedelyezveTertiveveny = repo.GetErtek("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_TERTIVEVENY", false);
                cimiratNyomtatasBeallitas.sAlapertelmezettNyomtatoCimiratA4 = repo.GetErtek("CIBEALL_ALAPERTELMEZETT_NYOMTATO_CIMIRATA4", string.Empty);
                cimiratNyomtatasBeallitas.sAlapertelmezettNyomtatoCimiratA5 = repo.GetErtek("CIBEALL_ALAPERTELMEZETT_NYOMTATO_CIMIRATA5", string.Empty);
                cimiratNyomtatasBeallitas.sAlapertelmezettNyomtatoFeladojegyzek = repo.GetErtek("CIBEALL_ALAPERTELMEZETT_NYOMTATO_FELADOJEGYZEK", string.Empty);
                cimiratNyomtatasBeallitas.sAlapertelmezettNyomtatoTertiveveny = repo.GetErtek("CIBEALL_ALAPERTELMEZETT_NYOMTATO_TERTIVEVENY", string.Empty);
                // This key has a null default, so a missing value gives null rather than an empty
                // string; CimiratNyomtatasBeallitasEgyezik compares it with string.Equals, so null
                // and "" count as different.
                cimiratNyomtatasBeallitas.sInverzCimiratkep = repo.GetErtek<string>("CIBEALL_INVERZ_CIMIRATKEP", null);
                cimiratNyomtatasBeallitas.bAutomatikusNyomtatasOsszesito = repo.GetErtek("CIBEALL_AUTOMATIKUS_NYOMTATAS_OSSZESITO", false);
                cimiratNyomtatasBeallitas.bAutomatikusNyomtatasFeladojegyzek = repo.GetErtek("CIBEALL_AUTOMATIKUS_NYOMTATAS_FELADOJEGYZEK", false);
                cimiratNyomtatasBeallitas.bAutomatikusNyomtatasRaklapos = repo.GetErtek("CIBEALL_AUTOMATIKUS_NYOMTATAS_RAKLAPOS", false);
                // Default print counts: 1 summary, 2 dispatch lists and 1 pallet sheet.
                cimiratNyomtatasBeallitas.iFeladasOsszesitoPeldany = repo.GetErtek("CIBEALL_OSSZESITO_PELDANY", 1);
                cimiratNyomtatasBeallitas.iFeladojegyzekPeldany = repo.GetErtek("CIBEALL_FELADOJEGYZEK_PELDANY", 2);
                cimiratNyomtatasBeallitas.iRaklaposPeldany = repo.GetErtek("CIBEALL_RAKLAPOS_PELDANY", 1);

                return cimiratNyomtatasBeallitas;
            }
        }

        /// <summary>
        /// Writes every field read by GetCimiratNyomtatasBeallitas back under the same keys in one
        /// commit, so a Get followed by a Save is a round trip.
        /// </summary>
        public void SaveCimiratNyomtatasBeallitas(CimiratNyomtatasBeallitas cimiratNyomtatasBeallitas)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;

                repo.InsertOrUpdate("CIBEALL_EMAIL", cimiratNyomtatasBeallitas.bEmail.ToString());
                repo.InsertOrUpdate("CIBEALL_TELEFON", cimiratNyomtatasBeallitas.bTelefon.ToString());
                repo.InsertOrUpdate("CIBEALL_EMAIL_CIMZETT", cimiratNyomtatasBeallitas.bEmailCimzett.ToString());
                repo.InsertOrUpdate("CIBEALL_TELEFON_CIMZETT", cimiratNyomtatasBeallitas.bTelefonCimzett.ToString());
                repo.InsertOrUpdate("CIBEALL_UGYFELADAT1", cimiratNyomtatasBeallitas.bUgyfeladat1.ToString());
                repo.InsertOrUpdate("CIBEALL_UGYFELADAT2", cimiratNyomtatasBeallitas.bUgyfeladat2.ToString());
                // Null or empty paths and free texts are stored as an empty string; after that,
                // the next Get returns "" rather than the default path, because the key now
                // exists.
                repo.InsertOrUpdate("CIBEALL_CIMIRATMENTESIUTVONAL", string.IsNullOrEmpty(cimiratNyomtatasBeallitas.sCimiratMentesiUtvonal) ? string.Empty : cimiratNyomtatasBeallitas.sCimiratMentesiUtvonal);
                repo.InsertOrUpdate("CIBEALL_PDF", cimiratNyomtatasBeallitas.bPDFFajlKeszitese.ToString());
                repo.InsertOrUpdate("CIBEALL_EMAILKULDES", cimiratNyomtatasBeallitas.bEmailKuldes.ToString());
                // Enums are stored as their integer value in the invariant culture, matching the
                // integer read and cast in the getter.
                repo.InsertOrUpdate("CIBEALL_ETIKETTBAL", ((int)cimiratNyomtatasBeallitas.sEtikettBeallitasokBal).ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("CIBEALL_ETIKETT_SZOVEGBAL", string.IsNullOrEmpty(cimiratNyomtatasBeallitas.sEtikettBeallitasok_SzabadszovegBal) ? string.Empty : cimiratNyomtatasBeallitas.sEtikettBeallitasok_SzabadszovegBal);
                repo.InsertOrUpdate("CIBEALL_ETIKETTJOBB", ((int)cimiratNyomtatasBeallitas.sEtikettBeallitasokJobb).ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("CIBEALL_ETIKETT_SZOVEGJOBB", string.IsNullOrEmpty(cimiratNyomtatasBeallitas.sEtikettBeallitasok_SzabadszovegJobb) ? string.Empty : cimiratNyomtatasBeallitas.sEtikettBeallitasok_SzabadszovegJobb);
                repo.InsertOrUpdate("CIBEALL_ETIKETT_HELYE", ((int)cimiratNyomtatasBeallitas.sEtikettElhelyezkedese).ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("CIBEALL_NORMAL_UZLETI_X", cimiratNyomtatasBeallitas.iNormalUzletiX.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("CIBEALL_NORMAL_UZLETI_Y", cimiratNyomtatasBeallitas.iNormalUzletiY.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("CIBEALL_NORMAL_UZLETI_ELTOLAS", cimiratNyomtatasBeallitas.iNormalUzletiEltolas.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("CIBEALL_AUTOMATIKUS_NYOMTATAS", cimiratNyomtatasBeallitas.bAutomatikusNyomtatas.ToString());
                repo.InsertOrUpdate("CIBEALL_AUTOMATIKUS_NYOMTATAS_BCR", cimiratNyomtatasBeallitas.bAutomatikusNyomtatasBCR.ToString());
                repo.InsertOrUpdate("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_CIMIRATA4", cimiratNyomtatasBeallitas.bAlapertelmezettNyomtatoEngedelyezveCimiratA4.ToString());
                repo.InsertOrUpdate("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_CIMIRATA5", cimiratNyomtatasBeallitas.bAlapertelmezettNyomtatoEngedelyezveCimiratA5.ToString());
                repo.InsertOrUpdate("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_FELADOJEGYZEK", cimiratNyomtatasBeallitas.bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek.ToString());
                repo.InsertOrUpdate("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_TERTIVEVENY", cimiratNyomtatasBeallitas.bAlapertelmezettNyomtatoEngedelyezveTertiveveny.ToString());
                // Printer names and the inverse-image setting are passed through unchanged, so a
                // null value goes straight to InsertOrUpdate.
                repo.InsertOrUpdate("CIBEALL_ALAPERTELMEZETT_NYOMTATO_CIMIRATA4", cimiratNyomtatasBeallitas.sAlapertelmezettNyomtatoCimiratA4);
                repo.InsertOrUpdate("CIBEALL_ALAPERTELMEZETT_NYOMTATO_CIMIRATA5", cimiratNyomtatasBeallitas.sAlapertelmezettNyomtatoCimiratA5);
                repo.InsertOrUpdate("CIBEALL_ALAPERTELMEZETT_NYOMTATO_FELADOJEGYZEK", cimiratNyomtatasBeallitas.sAlapertelmezettNyomtatoFeladojegyzek);
                repo.InsertOrUpdate("CIBEALL_ALAPERTELMEZETT_NYOMTATO_TERTIVEVENY", cimiratNyomtatasBeallitas.sAlapertelmezettNyomtatoTertiveveny);
                repo.InsertOrUpdate("CIBEALL_INVERZ_CIMIRATKEP", cimiratNyomtatasBeallitas.sInverzCimiratkep);

                repo.InsertOrUpdate("CIBEALL_AUTOMATIKUS_NYOMTATAS_OSSZESITO", cimiratNyomtatasBeallitas.bAutomatikusNyomtatasOsszesito.ToString());
                repo.InsertOrUpdate("CIBEALL_AUTOMATIKUS_NYOMTATAS_FELADOJEGYZEK", cimiratNyomtatasBeallitas.bAutomatikusNyomtatasFeladojegyzek.ToString());
                repo.InsertOrUpdate("CIBEALL_AUTOMATIKUS_NYOMTATAS_RAKLAPOS", cimiratNyomtatasBeallitas.bAutomatikusNyomtatasRaklapos.ToString());
                repo.InsertOrUpdate("CIBEALL_OSSZESITO_PELDANY", cimiratNyomtatasBeallitas.iFeladasOsszesitoPeldany.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("CIBEALL_FELADOJEGYZEK_PELDANY", cimiratNyomtatasBeallitas.iFeladojegyzekPeldany.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("CIBEALL_RAKLAPOS_PELDANY", cimiratNyomtatasBeallitas.iRaklaposPeldany.ToString(CultureInfo.InvariantCulture));

                ctx.Commit();
            }
        }

        /// <summary>
        /// Compares two label-printing settings field by field and returns false at the first
        /// difference; it returns false if either argument is null, including when both are null.
        /// </summary>
        public bool CimiratNyomtatasBeallitasEgyezik(CimiratNyomtatasBeallitas a, CimiratNyomtatasBeallitas b)
        {
            if (a == null || b == null)
            {
                return false;
            }

            if (a.bEmail != b.bEmail)
            {
                return false;
            }

            if (a.bEmailCimzett != b.bEmailCimzett)
            {
                return false;
            }

            if(a.bEmailKuldes != b.bEmailKuldes) 
            { 
                return false;
            }

            if(a.bPDFFajlKeszitese != b.bPDFFajlKeszitese) 
            { 
                return false;
            }

            if (a.bTelefon != b.bTelefon)
            {
                return false;
            }

            if (a.bTelefonCimzett != b.bTelefonCimzett)
            {
                return false;
            }

            if (a.bUgyfeladat1 != b.bUgyfeladat1)
            {
                return false;
            }

            if (a.bUgyfeladat2 != b.bUgyfeladat2)
            {
                return false;
            }

            // The == operator on strings compares content ordinally and case-sensitively, so paths
            // that differ only in letter case count as different.
            if(a.sCimiratMentesiUtvonal != b.sCimiratMentesiUtvonal)
            {
                return false;
            }

            if (a.sEtikettBeallitasokBal != b.sEtikettBeallitasokBal)
            {
                return false;
            }

            if (a.sEtikettBeallitasok_SzabadszovegBal != b.sEtikettBeallitasok_SzabadszovegBal)
            {
                return false;
            }

            if (a.sEtikettBeallitasokJobb != b.sEtikettBeallitasokJobb)
            {
                return false;
            }

            if (a.sEtikettBeallitasok_SzabadszovegJobb != b.sEtikettBeallitasok_SzabadszovegJobb)
            {
                return false;
            }

            if (a.sEtikettElhelyezkedese != b.sEtikettElhelyezkedese)
            {
                return false;
            }

            if (a.iNormalUzletiX != b.iNormalUzletiX)
            {
                return false;
            }

            if (a.iNormalUzletiY != b.iNormalUzletiY)
            {
                return false;
            }

            if (a.iNormalUzletiEltolas != b.iNormalUzletiEltolas)
            {
                return false;
            }

            if(a.bAutomatikusNyomtatas != b.bAutomatikusNyomtatas)
            {
                return false;
            }

            if (a.bAutomatikusNyomtatasBCR != b.bAutomatikusNyomtatasBCR)
            {
                return false;
            }

            if (a.bAlapertelmezettNyomtatoEngedelyezveCimiratA4 != b.bAlapertelmezettNyomtatoEngedelyezveCimiratA4)
            {
                return false;
            }

            if (a.bAlapertelmezettNyomtatoEngedelyezveCimiratA5 != b.bAlapertelmezettNyomtatoEngedelyezveCimiratA5)
            {
                return false;
            }

            if (a.bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek != b.bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek)
            {
                return false;
            }

            if (a.bAlapertelmezettNyomtatoEngedelyezveTertiveveny != b.bAlapertelmezettNyomtatoEngedelyezveTertiveveny)
            {
                return false;
            }

            if (a.sAlapertelmezettNyomtatoCimiratA4 != b.sAlapertelmezettNyomtatoCimiratA4)
            {
                return false;
            }            

            if (a.sAlapertelmezettNyomtatoCimiratA5 != b.sAlapertelmezettNyomtatoCimiratA5)
            {
                return false;
            }

            if (a.sAlapertelmezettNyomtatoFeladojegyzek != b.sAlapertelmezettNyomtatoFeladojegyzek)
            {
                return false;
            }            

            if(a.sAlapertelmezettNyomtatoTertiveveny != b.sAlapertelmezettNyomtatoTertiveveny)
            {
                return false;
            }

            // string.Equals with two strings gives the same ordinal result as == in the other
            // checks.
            if(!string.Equals(a.sInverzCimiratkep, b.sInverzCimiratkep))
            {
                return false;
            }

            if (a.bAutomatikusNyomtatasOsszesito != b.bAutomatikusNyomtatasOsszesito)
            {
                return false;
            }

            if (a.bAutomatikusNyomtatasFeladojegyzek != b.bAutomatikusNyomtatasFeladojegyzek)
            {
                return false;
            }

            if (a.bAutomatikusNyomtatasRaklapos != b.bAutomatikusNyomtatasRaklapos)
            {
                return false;
            }

            if (a.iFeladasOsszesitoPeldany != b.iFeladasOsszesitoPeldany)
            {
                return false;
            }

            if (a.iFeladojegyzekPeldany != b.iFeladojegyzekPeldany)
            {
                return false;
            }

            if (a.iRaklaposPeldany != b.iRaklaposPeldany)
            {
                return false;
            }

            // Reached only when every compared field matched.
            return true;
        }

        #endregion

        #region Email cím beállítások

        /// <summary>
        /// Reads the sender and copy addresses used for each kind of e-mail from the local store;
        /// every address defaults to an empty string, and the copy-to-sender flag defaults to
        /// false.
        /// </summary>
        public EmailCimBeallitasok GetEmailCimBeallitasok()
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                EmailCimBeallitasok emailCimBeallitasok = new EmailCimBeallitasok();
                emailCimBeallitasok.feladoEFJ = repo.GetErtek("EMAIL_FELADOEFJ", string.Empty);
                emailCimBeallitasok.feladoSzallitasRendeles = repo.GetErtek("EMAIL_FELADOSZALLITASRENDELES", string.Empty);
                emailCimBeallitasok.feladoTajekoztato = repo.GetErtek("EMAIL_FELADOTAJEKOZTATO", string.Empty);
                emailCimBeallitasok.feladoHibajelzes = repo.GetErtek("EMAIL_FELADOHIBAJELZES", string.Empty);
                emailCimBeallitasok.feladoUgyfelszolgalat = repo.GetErtek("EMAIL_FELADOUGYFELSZOLGALAT", string.Empty);
                emailCimBeallitasok.cimzettEFJCc = repo.GetErtek("EMAIL_CIMZETTEFJCC", string.Empty);
                emailCimBeallitasok.cimzettNemzetkoziEFJCc = repo.GetErtek("EMAIL_CIMZETTNEMZETKOZIEFJCC", string.Empty);
                emailCimBeallitasok.cimzettSzallitasRendelesCc = repo.GetErtek("EMAIL_CIMZETTSZALLITASRENDELESCC", string.Empty);
                emailCimBeallitasok.cimzettTajekoztatoMasolatFeladonak = repo.GetErtek("EMAIL_CIMZETTTAJEKOZTATOMASOLATFELADONAK", false);
                emailCimBeallitasok.cimzettHibajelzesCc = repo.GetErtek("EMAIL_CIMZETTHIBAJELZESCC", string.Empty);
                emailCimBeallitasok.cimzettUgyfelRendelkezesCc = repo.GetErtek("EMAIL_CIMZETTUGYFELRENDELKEZESCC", string.Empty);
                emailCimBeallitasok.cimzettUgyfelszolgalatCc = repo.GetErtek("EMAIL_CIMZETTUGYFELSZOLGALATCC", string.Empty);
                return emailCimBeallitasok;
            }
        }

        /// <summary>
        /// Writes the e-mail address settings, turning null into an empty string, so a later Get
        /// never returns null for these keys.
        /// </summary>
        public void SaveEmailCimBeallitasok(EmailCimBeallitasok emailCimBeallitasok)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("EMAIL_FELADOEFJ", emailCimBeallitasok.feladoEFJ ?? string.Empty);
                repo.InsertOrUpdate("EMAIL_FELADOSZALLITASRENDELES", emailCimBeallitasok.feladoSzallitasRendeles ?? string.Empty);
                repo.InsertOrUpdate("EMAIL_FELADOTAJEKOZTATO", emailCimBeallitasok.feladoTajekoztato ?? string.Empty);
                repo.InsertOrUpdate("EMAIL_FELADOHIBAJELZES", emailCimBeallitasok.feladoHibajelzes ?? string.Empty);
                repo.InsertOrUpdate("EMAIL_FELADOUGYFELSZOLGALAT", emailCimBeallitasok.feladoUgyfelszolgalat ?? string.Empty);
                repo.InsertOrUpdate("EMAIL_CIMZETTEFJCC", emailCimBeallitasok.cimzettEFJCc ?? string.Empty);
                repo.InsertOrUpdate("EMAIL_CIMZETTNEMZETKOZIEFJCC", emailCimBeallitasok.cimzettNemzetkoziEFJCc ?? string.Empty);
                repo.InsertOrUpdate("EMAIL_CIMZETTSZALLITASRENDELESCC", emailCimBeallitasok.cimzettSzallitasRendelesCc ?? string.Empty);
                // The only boolean among the e-mail settings, stored as "True" or "False".
                repo.InsertOrUpdate("EMAIL_CIMZETTTAJEKOZTATOMASOLATFELADONAK", emailCimBeallitasok.cimzettTajekoztatoMasolatFeladonak.ToString());
                repo.InsertOrUpdate("EMAIL_CIMZETTHIBAJELZESCC", emailCimBeallitasok.cimzettHibajelzesCc ?? string.Empty);
                repo.InsertOrUpdate("EMAIL_CIMZETTUGYFELRENDELKEZESCC", emailCimBeallitasok.cimzettUgyfelRendelkezesCc ?? string.Empty);
                repo.InsertOrUpdate("EMAIL_CIMZETTUGYFELSZOLGALATCC", emailCimBeallitasok.cimzettUgyfelszolgalatCc ?? string.Empty);

                ctx.Commit();
            }
        }

        /// <summary>
        /// Field-by-field equality of two e-mail address settings; false if either is null, and
        /// string fields are compared exactly and case-sensitively.
        /// </summary>
        public bool EmailCimBeallitasEgyezik(EmailCimBeallitasok a, EmailCimBeallitasok b)
        {
            if (a == null || b == null)
            {
                return false;
            }

            if (a.cimzettEFJCc != b.cimzettEFJCc)
            {
                return false;
            }

            if (a.cimzettNemzetkoziEFJCc != b.cimzettNemzetkoziEFJCc)
            {
                return false;
            }

            if(a.cimzettHibajelzesCc != b.cimzettHibajelzesCc)
            {
                return false;
            }

            if (a.cimzettSzallitasRendelesCc != b.cimzettSzallitasRendelesCc)
            {
                return false;
            }

            if(a.cimzettTajekoztatoMasolatFeladonak != b.cimzettTajekoztatoMasolatFeladonak)
            {
                return false;
            }

            if (a.cimzettUgyfelRendelkezesCc != b.cimzettUgyfelRendelkezesCc)
            {
                return false;
            }

            if (a.feladoEFJ != b.feladoEFJ)
            {
                return false;
            }

            if (a.feladoHibajelzes != b.feladoHibajelzes)
            {
                return false;
            }

            if (a.feladoSzallitasRendeles != b.feladoSzallitasRendeles)
            {
                return false;
            }

            if (a.feladoTajekoztato != b.feladoTajekoztato)
            {
                return false;
            }

            if (a.feladoUgyfelszolgalat != b.feladoUgyfelszolgalat)
            {
                return false;
            }

            if (a.cimzettUgyfelszolgalatCc != b.cimzettUgyfelszolgalatCc)
            {
                return false;
            }

            return true;
        }

        #endregion

        #region Feladójegyzékbeállítások

        /// <summary>
        /// Reads the dispatch-list settings from one of two key sets: pIslehivasos true selects the
        /// keys with the LEH infix, false selects the plain ones. Both sets default to 0 for the
        /// numeric IDs and to an empty string for the texts.
        /// </summary>
        public FeladojegyzekBeallitas GetFeladojegyzekBeallitas(bool pIslehivasos)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                FeladojegyzekBeallitas feladojegyzekBeallitas = new FeladojegyzekBeallitas();
                // The two branches fill the same six properties, so the caller can use either
                // result the same way.
                if (!pIslehivasos)
                {
                    feladojegyzekBeallitas.Akcio = repo.GetErtek("FELADOJEGYZEK_BELLAITAS_AKCIO", 0);
                    feladojegyzekBeallitas.MegallapodasAzonosito = repo.GetErtek("FELADOJEGYZEK_BELLAITAS_MEGAZON", string.Empty);
                    feladojegyzekBeallitas.Felvevohely = repo.GetErtek("FELADOJEGYZEK_BELLAITAS_FELVEVOHELY", string.Empty);
                    feladojegyzekBeallitas.PartnerId = repo.GetErtek("FELADOJEGYZEK_BELLAITAS_PARTNERID", 0);
                    feladojegyzekBeallitas.Szamlaszam = repo.GetErtek("FELADOJEGYZEK_BELLAITAS_SZAMLASZAM", string.Empty);
                    feladojegyzekBeallitas.CimId = repo.GetErtek("FELADOJEGYZEK_BELLAITAS_CIMID", 0);
                }
                else
                {
                    feladojegyzekBeallitas.Akcio = repo.GetErtek("FELADOJEGYZEK_LEH_BELLAITAS_AKCIO", 0);
                    feladojegyzekBeallitas.MegallapodasAzonosito = repo.GetErtek("FELADOJEGYZEK_LEH_BELLAITAS_MEGAZON", "");
                    feladojegyzekBeallitas.Felvevohely = repo.GetErtek("FELADOJEGYZEK_LEH_BELLAITAS_FELVEVOHELY", "");
                    feladojegyzekBeallitas.PartnerId = repo.GetErtek("FELADOJEGYZEK_LEH_BELLAITAS_PARTNERID", 0);
                    feladojegyzekBeallitas.Szamlaszam = repo.GetErtek("FELADOJEGYZEK_LEH_BELLAITAS_SZAMLASZAM", "");
                    feladojegyzekBeallitas.CimId = repo.GetErtek("FELADOJEGYZEK_LEH_BELLAITAS_CIMID", 0);
                }
                return feladojegyzekBeallitas;
            }
        }

        /// <summary>
        /// Saves the dispatch-list settings under the key set chosen by isLehivasos, mirroring
        /// GetFeladojegyzekBeallitas; null or empty texts are stored as "".
        /// </summary>
        public void SaveFeladojegyzekBeallitas(FeladojegyzekBeallitas feladojegyzekBeallitas, bool isLehivasos)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                if (!isLehivasos)
                {
                    // The plain branch formats the numeric fields with the invariant culture.
                    repo.InsertOrUpdate("FELADOJEGYZEK_BELLAITAS_AKCIO", feladojegyzekBeallitas.Akcio.ToString(CultureInfo.InvariantCulture));
                    repo.InsertOrUpdate("FELADOJEGYZEK_BELLAITAS_MEGAZON", string.IsNullOrEmpty(feladojegyzekBeallitas.MegallapodasAzonosito) ? string.Empty : feladojegyzekBeallitas.MegallapodasAzonosito);
                    repo.InsertOrUpdate("FELADOJEGYZEK_BELLAITAS_FELVEVOHELY", string.IsNullOrEmpty(feladojegyzekBeallitas.Felvevohely) ? string.Empty : feladojegyzekBeallitas.Felvevohely);
                    repo.InsertOrUpdate("FELADOJEGYZEK_BELLAITAS_PARTNERID", feladojegyzekBeallitas.PartnerId.ToString(CultureInfo.InvariantCulture));
                    repo.InsertOrUpdate("FELADOJEGYZEK_BELLAITAS_SZAMLASZAM", !string.IsNullOrEmpty(feladojegyzekBeallitas.Szamlaszam) ? feladojegyzekBeallitas.Szamlaszam : "");
                    repo.InsertOrUpdate("FELADOJEGYZEK_BELLAITAS_CIMID", feladojegyzekBeallitas.CimId.ToString(CultureInfo.InvariantCulture));
                }
                else
                {
                    // The LEH branch writes the same six fields under the LEH-prefixed keys.
                    repo.InsertOrUpdate("FELADOJEGYZEK_LEH_BELLAITAS_AKCIO", feladojegyzekBeallitas.Akcio.ToString());
                    repo.InsertOrUpdate("FELADOJEGYZEK_LEH_BELLAITAS_MEGAZON", string.IsNullOrEmpty(feladojegyzekBeallitas.MegallapodasAzonosito) ? "" : feladojegyzekBeallitas.MegallapodasAzonosito);
                    repo.InsertOrUpdate("FELADOJEGYZEK_LEH_BELLAITAS_FELVEVOHELY", string.IsNullOrEmpty(feladojegyzekBeallitas.Felvevohely) ? "" : feladojegyzekBeallitas.Felvevohely);
                    repo.InsertOrUpdate("FELADOJEGYZEK_LEH_BELLAITAS_PARTNERID", feladojegyzekBeallitas.PartnerId.ToString());
                    repo.InsertOrUpdate("FELADOJEGYZEK_LEH_BELLAITAS_SZAMLASZAM", string.IsNullOrEmpty(feladojegyzekBeallitas.Szamlaszam) ? "" : feladojegyzekBeallitas.Szamlaszam);
                    repo.InsertOrUpdate("FELADOJEGYZEK_LEH_BELLAITAS_CIMID", feladojegyzekBeallitas.CimId.ToString());
                }

                ctx.Commit();
            }
        }
        #endregion

        #region Figyelmeztetőüzenet beállítások

        /// <summary>
        /// Reads the warning-message settings: two show-on flags defaulting to true, and the
        /// thresholds iDarab (default 300) and iNap (default 14).
        /// </summary>
        public FigyelmeztetoUzenetBeallitas GetFigyelmeztetoUzenetBeallitas()
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                FigyelmeztetoUzenetBeallitas figyelmeztetoUzenetBeallitas = new FigyelmeztetoUzenetBeallitas();
                figyelmeztetoUzenetBeallitas.bUjFeladojegyzekNyitasakor = repo.GetErtek("FIGYUZ_UJFJNYIT", true);
                figyelmeztetoUzenetBeallitas.bUjKuldemenyRogzitesekor = repo.GetErtek("FIGYUZ_UJKROGZ", true);
                figyelmeztetoUzenetBeallitas.iDarab = repo.GetErtek("FIGYUZ_DB", 300);
                figyelmeztetoUzenetBeallitas.iNap = repo.GetErtek("FIGYUZ_NAP", 14);
                return figyelmeztetoUzenetBeallitas;
            }
        }

        /// <summary>
        /// Writes the four warning-message settings and commits them together.
        /// </summary>
        public void SaveFigyelmeztetoUzenetBeallitas(FigyelmeztetoUzenetBeallitas figyelmeztetoUzenetBeallitas)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("FIGYUZ_UJFJNYIT", figyelmeztetoUzenetBeallitas.bUjFeladojegyzekNyitasakor.ToString());
                repo.InsertOrUpdate("FIGYUZ_UJKROGZ", figyelmeztetoUzenetBeallitas.bUjKuldemenyRogzitesekor.ToString());
                repo.InsertOrUpdate("FIGYUZ_DB", figyelmeztetoUzenetBeallitas.iDarab.ToString());
                repo.InsertOrUpdate("FIGYUZ_NAP", figyelmeztetoUzenetBeallitas.iNap.ToString());
                ctx.Commit();
            }
        }

        /// <summary>
        /// Equality of two warning-message settings over their four fields; false if either is
        /// null.
        /// </summary>
        public bool FigyelmeztetoUzenetBeallitasEgyezik(FigyelmeztetoUzenetBeallitas a, FigyelmeztetoUzenetBeallitas b)
        {

            if (a == null || b == null)
            {
                return false;
            }

            if (a.bUjFeladojegyzekNyitasakor != b.bUjFeladojegyzekNyitasakor)
            {
                return false;
            }

            if (a.bUjKuldemenyRogzitesekor != b.bUjKuldemenyRogzitesekor)
            {
                return false;
            }

            if (a.iDarab != b.iDarab)
            {
                return false;
            }

            if (a.iNap != b.iNap)
            {
                return false;
            }

            return true;
        }

        #endregion

        #region Küldemény import szerkezet

        /// <summary>
        /// Returns the domestic shipment import layout from the global store, reading it only on
        /// the first call; later calls return the same cached object. Every column key defaults to
        /// null, so an unconfigured column is null.
        /// </summary>
        public KuldemenyImportSzerkezet GetKuldemenyImportSzerkezet()
        {
            if (_kuldemenyImportSzerkezet == null)
            {
                using (var ctx = new UnitOfWorkGlobalDb())
                {
                    var repo = ctx.Beallitasok;
                    // The new object is stored in the static field before its properties are read,
                    // so an exception during the reads leaves that partly filled object cached.
                    _kuldemenyImportSzerkezet = new KuldemenyImportSzerkezet();
                    _kuldemenyImportSzerkezet.Nev = repo.GetErtek<string>("KULDIMP_NEV", null);
                    _kuldemenyImportSzerkezet.Irszam = repo.GetErtek<string>("KULDIMP_IRSZAM", null);
                    _kuldemenyImportSzerkezet.Telepules = repo.GetErtek<string>("KULDIMP_TELEPULES", null);
                    _kuldemenyImportSzerkezet.Cim = repo.GetErtek<string>("KULDIMP_CIM", null);
                    _kuldemenyImportSzerkezet.Tomeg = repo.GetErtek<string>("KULDIMP_TOMEG", null);
                    _kuldemenyImportSzerkezet.Alapdij = repo.GetErtek<string>("KULDIMP_ALAPDIJ", null);
                    _kuldemenyImportSzerkezet.ENY = repo.GetErtek<string>("KULDIMP_ENY", null);
                    _kuldemenyImportSzerkezet.UV = repo.GetErtek<string>("KULDIMP_UV", null);
                    _kuldemenyImportSzerkezet.Kulonszolg = repo.GetErtek<string>("KULDIMP_KULONSZOLG", null);
                    _kuldemenyImportSzerkezet.Ugyfel1 = repo.GetErtek<string>("KULDIMP_UGYF1", null);
                    _kuldemenyImportSzerkezet.Ugyfel2 = repo.GetErtek<string>("KULDIMP_UGYF2", null);
                    _kuldemenyImportSzerkezet.Megj = repo.GetErtek<string>("KULDIMP_MEGJ", null);
                    _kuldemenyImportSzerkezet.EMail = repo.GetErtek<string>("KULDIMP_EMAIL", null);
                    _kuldemenyImportSzerkezet.Telszam = repo.GetErtek<string>("KULDIMP_TELSZAM", null);
                    _kuldemenyImportSzerkezet.Partnerkod = repo.GetErtek<string>("KULDIMP_PARNERKOD", null);
                    _kuldemenyImportSzerkezet.CimKoztNev = repo.GetErtek<string>("KULDIMP_CIMKOZTNEV", null);
                    _kuldemenyImportSzerkezet.CimKoztJelleg = repo.GetErtek<string>("KULDIMP_CIMKOZTJELLEG", null);
                    _kuldemenyImportSzerkezet.CimKoztHsz = repo.GetErtek<string>("KULDIMP_CIMKOZTHSZ", null);
                    _kuldemenyImportSzerkezet.KezbesitoHely = repo.GetErtek<string>("KULDIMP_KEZBHELY", null);
                    _kuldemenyImportSzerkezet.MeretX = repo.GetErtek<string>("KULDIMP_MERETX", null);
                    _kuldemenyImportSzerkezet.MeretY = repo.GetErtek<string>("KULDIMP_MERETY", null);
                    _kuldemenyImportSzerkezet.MeretZ = repo.GetErtek<string>("KULDIMP_MERETZ", null);
                    _kuldemenyImportSzerkezet.MasolatokSzama = repo.GetErtek<string>("KULDIMP_MASOLATOK_SZAMA", null);
                    _kuldemenyImportSzerkezet.InverzMasolatokSzama = repo.GetErtek<string>("KULDIMP_INVERZEK_SZAMA", null);
                    _kuldemenyImportSzerkezet.Fixnap = repo.GetErtek<string>("KULDIMP_FIXNAP", null);
                    _kuldemenyImportSzerkezet.Hulladek = repo.GetErtek<string>("KULDIMP_HULLADEK", null);
                }
            }
            return _kuldemenyImportSzerkezet;
        }

        /// <summary>
        /// Same lazy, static caching as the domestic layout, using the NEMZETKOZI_KULDIMP_ keys of
        /// the global store; the property names do not always match the key names (for example,
        /// Tomeg is read from NEMZETKOZI_KULDIMP_SULY).
        /// </summary>
        public NemzetkoziKuldemenyImportSzerkezet GetNemzetkoziKuldemenyImportSzerkezet()
        {
            if (_nemzetkoziKuldemenyImportSzerkezet == null)
            {
                using (var ctx = new UnitOfWorkGlobalDb())
                {
                    var repo = ctx.Beallitasok;
                    _nemzetkoziKuldemenyImportSzerkezet = new NemzetkoziKuldemenyImportSzerkezet();
                    _nemzetkoziKuldemenyImportSzerkezet.Sorszam = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_SORSZAM", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettPartnerkod = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_PARTNER_KOD", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettNev = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_NEV", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettSzervezet = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_SZERVEZET", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettOrszag = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_ORSZAG", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettCim = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_CIM", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettIrszam = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_IRANYITOSZAM", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettTelepules = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_TELEPULES", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettEMail = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_EMAIL", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettTelefonszam = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_TELEFONSZAM", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettFax = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_FAX", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettUgyfeladat1 = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_UGYFELADAT_1", null);
                    _nemzetkoziKuldemenyImportSzerkezet.CimzettUgyfeladat2 = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_CIMZETT_UGYFELADAT_2", null);
                    _nemzetkoziKuldemenyImportSzerkezet.KuldemenyTipus = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_KULDEMENY_TIPUS", null);
                    _nemzetkoziKuldemenyImportSzerkezet.Tomeg = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_SULY", null);
                    _nemzetkoziKuldemenyImportSzerkezet.KezbesithetetlensegRendelkezes = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES", null);
                    _nemzetkoziKuldemenyImportSzerkezet.KezbesithetetlensegRendelkezesParameter = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER", null);
                    _nemzetkoziKuldemenyImportSzerkezet.KezbesithetetlensegRendelkezesSzallitasiMod = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD", null);
                    _nemzetkoziKuldemenyImportSzerkezet.Erteknyilvanitas = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_ERTEKNYILVANITAS", null);
                    _nemzetkoziKuldemenyImportSzerkezet.UVOsszeg = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_UV_OSSZEG", null);
                    _nemzetkoziKuldemenyImportSzerkezet.Kulonszolgaltatasok = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_KULONSZOLGALTATASOK", null);
                    _nemzetkoziKuldemenyImportSzerkezet.Megjegyzes = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_MEGJEGYZES", null);
                    _nemzetkoziKuldemenyImportSzerkezet.MasolatokSzama = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_MASOLATOK_SZAMA", null);
                    _nemzetkoziKuldemenyImportSzerkezet.ValutaErtek = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_VALUTA_ERTEK", null);
                    _nemzetkoziKuldemenyImportSzerkezet.Valutanem = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_VAUTANEM", null);
                    _nemzetkoziKuldemenyImportSzerkezet.ExportEngedelySzam = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_EXPORT_ENGEDELYSZAM", null);
                    _nemzetkoziKuldemenyImportSzerkezet.AruTartalom = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_ARU_TARTALOM", null);
                    _nemzetkoziKuldemenyImportSzerkezet.EMSPrintPack = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_EMS_PRINT_PACK", null);
                    _nemzetkoziKuldemenyImportSzerkezet.VamTetelAruNev = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_NEV", null);
                    _nemzetkoziKuldemenyImportSzerkezet.VamTetelAruDarab = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_DB", null);
                    _nemzetkoziKuldemenyImportSzerkezet.VamTetelAruErtek = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_ERTEK", null);
                    _nemzetkoziKuldemenyImportSzerkezet.VamTetelAruVamTarifaKod = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_VAM_TARIFA_KOD", null);
                    _nemzetkoziKuldemenyImportSzerkezet.VamTetelAruOrszag = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_ORSZAG", null);
                    _nemzetkoziKuldemenyImportSzerkezet.VamTetelAruMennyisegiEgyseg = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_MENNYISEGI_EGYSEG", null);
                    _nemzetkoziKuldemenyImportSzerkezet.VamTetelAruSuly = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_SULY", null);
                    _nemzetkoziKuldemenyImportSzerkezet.DokumentumEngedelySzam = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_DOKUMENTUM_DOKUMENTUM_AZONOSITOSZAM", null);
                    _nemzetkoziKuldemenyImportSzerkezet.DokumentumTipus = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_DOKUMENTUM_DOKUMENTUMTIPUS", null);
                    _nemzetkoziKuldemenyImportSzerkezet.DokumentumNev = repo.GetErtek<string>("NEMZETKOZI_KULDIMP_DOKUMENTUM_NYOMTATVANYSZAM", null);
                }
            }
            return _nemzetkoziKuldemenyImportSzerkezet;
        }

        /// <summary>
        /// Writes the domestic import layout to the global store and then makes the passed object
        /// the cache, so the next Get returns this same object without reading the store.
        /// </summary>
        public void SaveKuldemenyImportSzerkezet(KuldemenyImportSzerkezet kuldImpSzerkezet)
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("KULDIMP_NEV", kuldImpSzerkezet.Nev);
                repo.InsertOrUpdate("KULDIMP_IRSZAM", kuldImpSzerkezet.Irszam);
                repo.InsertOrUpdate("KULDIMP_TELEPULES", kuldImpSzerkezet.Telepules);
                repo.InsertOrUpdate("KULDIMP_CIM", kuldImpSzerkezet.Cim);
                repo.InsertOrUpdate("KULDIMP_TOMEG", kuldImpSzerkezet.Tomeg);
                repo.InsertOrUpdate("KULDIMP_ALAPDIJ", kuldImpSzerkezet.Alapdij);
                repo.InsertOrUpdate("KULDIMP_ENY", kuldImpSzerkezet.ENY);
                repo.InsertOrUpdate("KULDIMP_UV", kuldImpSzerkezet.UV);
                repo.InsertOrUpdate("KULDIMP_KULONSZOLG", kuldImpSzerkezet.Kulonszolg);
                repo.InsertOrUpdate("KULDIMP_UGYF1", kuldImpSzerkezet.Ugyfel1);
                repo.InsertOrUpdate("KULDIMP_UGYF2", kuldImpSzerkezet.Ugyfel2);
                repo.InsertOrUpdate("KULDIMP_MEGJ", kuldImpSzerkezet.Megj);
                repo.InsertOrUpdate("KULDIMP_EMAIL", kuldImpSzerkezet.EMail);
                repo.InsertOrUpdate("KULDIMP_TELSZAM", kuldImpSzerkezet.Telszam);
                repo.InsertOrUpdate("KULDIMP_PARNERKOD", kuldImpSzerkezet.Partnerkod);
                repo.InsertOrUpdate("KULDIMP_CIMKOZTNEV", kuldImpSzerkezet.CimKoztNev);
                repo.InsertOrUpdate("KULDIMP_CIMKOZTJELLEG", kuldImpSzerkezet.CimKoztJelleg);
                repo.InsertOrUpdate("KULDIMP_CIMKOZTHSZ", kuldImpSzerkezet.CimKoztHsz);
                repo.InsertOrUpdate("KULDIMP_KEZBHELY", kuldImpSzerkezet.KezbesitoHely);
                repo.InsertOrUpdate("KULDIMP_MERETX", kuldImpSzerkezet.MeretX);
                repo.InsertOrUpdate("KULDIMP_MERETY", kuldImpSzerkezet.MeretY);
                repo.InsertOrUpdate("KULDIMP_MERETZ", kuldImpSzerkezet.MeretZ);
                repo.InsertOrUpdate("KULDIMP_MASOLATOK_SZAMA", kuldImpSzerkezet.MasolatokSzama);
                repo.InsertOrUpdate("KULDIMP_INVERZEK_SZAMA", kuldImpSzerkezet.InverzMasolatokSzama);
                repo.InsertOrUpdate("KULDIMP_FIXNAP", kuldImpSzerkezet.Fixnap);
                repo.InsertOrUpdate("KULDIMP_HULLADEK", kuldImpSzerkezet.Hulladek);
                ctx.Commit();
                // The cache is replaced only after Commit has returned; if Commit throws, the
                // previous cached layout stays.
                _kuldemenyImportSzerkezet = kuldImpSzerkezet;
            }
        }

        /// <summary>
        /// International counterpart of SaveKuldemenyImportSzerkezet, writing to the same key names
        /// that GetNemzetkoziKuldemenyImportSzerkezet reads and replacing the international cache
        /// after Commit.
        /// </summary>
        public void SaveNemzetkoziKuldemenyImportSzerkezet(NemzetkoziKuldemenyImportSzerkezet kuldImpSzerkezet)
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_SORSZAM", kuldImpSzerkezet.Sorszam);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_PARTNER_KOD", kuldImpSzerkezet.CimzettPartnerkod);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_NEV", kuldImpSzerkezet.CimzettNev);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_SZERVEZET", kuldImpSzerkezet.CimzettSzervezet);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_ORSZAG", kuldImpSzerkezet.CimzettOrszag);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_CIM", kuldImpSzerkezet.CimzettCim);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_IRANYITOSZAM", kuldImpSzerkezet.CimzettIrszam);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_TELEPULES", kuldImpSzerkezet.CimzettTelepules);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_EMAIL", kuldImpSzerkezet.CimzettEMail);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_TELEFONSZAM", kuldImpSzerkezet.CimzettTelefonszam);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_FAX", kuldImpSzerkezet.CimzettFax);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_UGYFELADAT_1", kuldImpSzerkezet.CimzettUgyfeladat1);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_CIMZETT_UGYFELADAT_2", kuldImpSzerkezet.CimzettUgyfeladat2);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_KULDEMENY_TIPUS", kuldImpSzerkezet.KuldemenyTipus);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_SULY", kuldImpSzerkezet.Tomeg);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES", kuldImpSzerkezet.KezbesithetetlensegRendelkezes);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER", kuldImpSzerkezet.KezbesithetetlensegRendelkezesParameter);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD", kuldImpSzerkezet.KezbesithetetlensegRendelkezesSzallitasiMod);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_ERTEKNYILVANITAS", kuldImpSzerkezet.Erteknyilvanitas);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_UV_OSSZEG", kuldImpSzerkezet.UVOsszeg);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_KULONSZOLGALTATASOK", kuldImpSzerkezet.Kulonszolgaltatasok);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_MEGJEGYZES", kuldImpSzerkezet.Megjegyzes);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_MASOLATOK_SZAMA", kuldImpSzerkezet.MasolatokSzama);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_VALUTA_ERTEK", kuldImpSzerkezet.ValutaErtek);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_VAUTANEM", kuldImpSzerkezet.Valutanem);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_EXPORT_ENGEDELYSZAM", kuldImpSzerkezet.ExportEngedelySzam);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_ARU_TARTALOM", kuldImpSzerkezet.AruTartalom);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_EMS_PRINT_PACK", kuldImpSzerkezet.EMSPrintPack);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_NEV", kuldImpSzerkezet.VamTetelAruNev);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_DB", kuldImpSzerkezet.VamTetelAruDarab);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_ERTEK", kuldImpSzerkezet.VamTetelAruErtek);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_VAM_TARIFA_KOD", kuldImpSzerkezet.VamTetelAruVamTarifaKod);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_ORSZAG", kuldImpSzerkezet.VamTetelAruOrszag);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_MENNYISEGI_EGYSEG", kuldImpSzerkezet.VamTetelAruMennyisegiEgyseg);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_SULY", kuldImpSzerkezet.VamTetelAruSuly);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_DOKUMENTUM_DOKUMENTUM_AZONOSITOSZAM", kuldImpSzerkezet.DokumentumEngedelySzam);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_DOKUMENTUM_DOKUMENTUMTIPUS", kuldImpSzerkezet.DokumentumTipus);
                repo.InsertOrUpdate("NEMZETKOZI_KULDIMP_DOKUMENTUM_NYOMTATVANYSZAM", kuldImpSzerkezet.DokumentumNev);
                ctx.Commit();
                _nemzetkoziKuldemenyImportSzerkezet = kuldImpSzerkezet;
            }
        }

        #endregion

        #region Küldemény import-export file nevek

        /// <summary>
        /// Returns the last domestic shipment export file name from the local store, or null when
        /// none is stored.
        /// </summary>
        public string GetKuldemenyExpFileName()
        {
            // The initial empty string is always overwritten by the read below, so the result is
            // null rather than "" when the key is missing.
            string expFileName = string.Empty;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                expFileName = ctx.Beallitasok.GetErtek<string>("kuldemeny_exp_filenev", null);
            }
            return expFileName;
        }

        /// <summary>
        /// Same as GetKuldemenyExpFileName under the key with the nemzetkozi_ prefix.
        /// </summary>
        public string GetNemzetkoziKuldemenyExpFileName()
        {
            string expFileName = string.Empty;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                expFileName = ctx.Beallitasok.GetErtek<string>($"{nemzetkozi_elotag}kuldemeny_exp_filenev", null);
            }
            return expFileName;
        }

        /// <summary>
        /// Returns the last domestic shipment import file name, or null when none is stored.
        /// </summary>
        public string GetKuldemenyImpFileName()
        {
            string impFileName = string.Empty;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                impFileName = ctx.Beallitasok.GetErtek<string>("kuldemeny_imp_filenev", null);
            }
            return impFileName;
        }

        /// <summary>
        /// Same as GetKuldemenyImpFileName under the key with the nemzetkozi_ prefix.
        /// </summary>
        public string GetNemzetkoziKuldemenyImpFileName()
        {
            string impFileName = string.Empty;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                impFileName = ctx.Beallitasok.GetErtek<string>($"{nemzetkozi_elotag}kuldemeny_imp_filenev", null);
            }
            return impFileName;
        }

        /// <summary>
        /// Stores the domestic export file name as given, including null, and commits it.
        /// </summary>
        public void SaveKuldemenyExpFileName(string filename)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate("kuldemeny_exp_filenev", filename);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Stores the domestic import file name as given and commits it.
        /// </summary>
        public void SaveKuldemenyImpFileName(string filename)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate("kuldemeny_imp_filenev", filename);
                ctx.Commit();
            }
        }

        #endregion

        #region Küldemény import-export oszlopsorrend

        /// <summary>
        /// Returns the stored column order of the manual domestic shipment export as a raw string,
        /// or null; the format of the string is left to the caller.
        /// </summary>
        public string GetKuldemenyExpOszlopSorrend()
        {
            string expOszlopSorrend = string.Empty;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                expOszlopSorrend = ctx.Beallitasok.GetErtek<string>("kuldemeny_exp_oszlopsorrend", null);
            }
            return expOszlopSorrend;
        }

        /// <summary>
        /// International variant of the export column order, read from the key with the nemzetkozi_
        /// prefix.
        /// </summary>
        public string GetNemzetkoziKuldemenyExpOszlopSorrend()
        {
            string expOszlopSorrend = string.Empty;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                expOszlopSorrend = ctx.Beallitasok.GetErtek<string>($"{nemzetkozi_elotag}kuldemeny_exp_oszlopsorrend", null);
            }
            return expOszlopSorrend;
        }

        /// <summary>
        /// Column order for the automatic export, kept under its own key, separate from the manual
        /// export order.
        /// </summary>
        public string GetKuldemenyAutoExpOszlopSorrend()
        {
            string expOszlopSorrend = string.Empty;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                expOszlopSorrend = ctx.Beallitasok.GetErtek<string>("kuldemeny_autoexp_oszlopsorrend", null);
            }
            return expOszlopSorrend;
        }

        /// <summary>
        /// International variant of the automatic export column order.
        /// </summary>
        public string GetNemzetkoziKuldemenyAutoExpOszlopSorrend()
        {
            string expOszlopSorrend = string.Empty;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                expOszlopSorrend = ctx.Beallitasok.GetErtek<string>($"{nemzetkozi_elotag}kuldemeny_autoexp_oszlopsorrend", null);
            }
            return expOszlopSorrend;
        }

        /// <summary>
        /// Stores the column-order string unchanged; GetKuldemenyExpOszlopSorrend returns it the
        /// same way.
        /// </summary>
        public void SaveKuldemenyExpOszlopSorrend(string oszlopok)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate("kuldemeny_exp_oszlopsorrend", oszlopok);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Stores the international export column order under the key with the nemzetkozi_ prefix.
        /// </summary>
        public void SaveNemzetkoziKuldemenyExpOszlopSorrend(string oszlopok)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate($"{nemzetkozi_elotag}kuldemeny_exp_oszlopsorrend", oszlopok);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Stores the automatic export column order; the manual export order is unaffected.
        /// </summary>
        public void SaveKuldemenyAutoExpOszlopSorrend(string oszlopok)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate("kuldemeny_autoexp_oszlopsorrend", oszlopok);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Stores the international automatic export column order.
        /// </summary>
        public void SaveNemzetkoziKuldemenyAutoExpOszlopSorrend(string oszlopok)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate($"{nemzetkozi_elotag}kuldemeny_autoexp_oszlopsorrend", oszlopok);
                ctx.Commit();
            }
        }

        #endregion

        #region Megrendelés beállítások

        /// <summary>
        /// Reads the order contact details from the local store; every field defaults to null. The
        /// keys use the MEGRNDELES spelling, which SaveMegrendelesek uses as well.
        /// </summary>
        public MegrendelesBeallitasok GetMegrendelesBeallitasok()
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                MegrendelesBeallitasok megrendeles = new MegrendelesBeallitasok();
                megrendeles.KapcsolattartoNev = repo.GetErtek<string>("MEGRNDELES_KAPCSOLATARTO_NEV", null);
                megrendeles.KapcsolattartoMobiltelefon = repo.GetErtek<string>("MEGRNDELES_KAPCSOLATARTO_MOBILTELEFON", null);
                megrendeles.KapcsolattartoTelefon = repo.GetErtek<string>("MEGRNDELES_KAPCSOLATARTO_TELEFON", null);
                megrendeles.MasolatEmail = repo.GetErtek<string>("MEGRNDELES_MASOLAT_EMAIL", null);
                megrendeles.BeszallitoPostahely = repo.GetErtek<string>("MEGRNDELES_BESZALLITOPOSTAHELY", null);
                return megrendeles;
            }
        }

        /// <summary>
        /// Writes the five order contact fields under the same keys that GetMegrendelesBeallitasok
        /// reads and commits them.
        /// </summary>
        public void SaveMegrendelesek(MegrendelesBeallitasok megrendeles)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("MEGRNDELES_KAPCSOLATARTO_NEV", megrendeles.KapcsolattartoNev);
                repo.InsertOrUpdate("MEGRNDELES_KAPCSOLATARTO_TELEFON", megrendeles.KapcsolattartoTelefon);
                repo.InsertOrUpdate("MEGRNDELES_KAPCSOLATARTO_MOBILTELEFON", megrendeles.KapcsolattartoMobiltelefon);
                repo.InsertOrUpdate("MEGRNDELES_MASOLAT_EMAIL", megrendeles.MasolatEmail);
                repo.InsertOrUpdate("MEGRNDELES_BESZALLITOPOSTAHELY", megrendeles.BeszallitoPostahely);
                ctx.Commit();
            }
        }

        #endregion

        #region Partner import-export oszlopsorrend

        /// <summary>
        /// Reads the domestic partner import column mapping from the global store. The ten basic
        /// columns default to the letters "A" to "J" in turn, while the structured address fields,
        /// the delivery mode and the note default to null.
        /// </summary>
        public PartnerImportSzerkezet GetPartnerImportSzerkezet()
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                PartnerImportSzerkezet partImpSzerkezet = new PartnerImportSzerkezet();
                // The defaults are plain strings; nothing here checks that a stored value is a
                // letter or that two fields do not share one.
                partImpSzerkezet.Sorszam = repo.GetErtek("sorszam", "A");
                partImpSzerkezet.Nev = repo.GetErtek("nev", "B");
                partImpSzerkezet.Telepules = repo.GetErtek("telepules", "C");
                partImpSzerkezet.KezbesitesiMod = repo.GetErtek<string>("kezbesitesi_mod", null);
                partImpSzerkezet.Cim = repo.GetErtek("cim", "D");
                partImpSzerkezet.Irszam = repo.GetErtek("irsz", "E");
                partImpSzerkezet.Telszam = repo.GetErtek("telefonszam", "F");
                partImpSzerkezet.EMail = repo.GetErtek("email", "G");
                partImpSzerkezet.Ugyfel1 = repo.GetErtek("ugyfeladat_1", "H");
                partImpSzerkezet.Ugyfel2 = repo.GetErtek("ugyfeladat_2", "I");
                partImpSzerkezet.Partnerkod = repo.GetErtek("partnerkod", "J");
                partImpSzerkezet.KozteruletNev = repo.GetErtek<string>("kozterulet_nev", null);
                partImpSzerkezet.KozteruletJelleg = repo.GetErtek<string>("kozterulet_jelleg", null);
                partImpSzerkezet.Hazszam = repo.GetErtek<string>("kozterulet_hsz", null);
                partImpSzerkezet.KezbesitoHely = repo.GetErtek<string>("kezbesito_hely", null);
                partImpSzerkezet.CimadatMegjegyzes = repo.GetErtek<string>("megjegyzes", null);
                return partImpSzerkezet;
            }
        }

        /// <summary>
        /// Writes all sixteen partner import columns under the same keys that
        /// GetPartnerImportSzerkezet reads; a null value is passed through unchanged.
        /// </summary>
        public void SavePartnerImportSzerkezet(PartnerImportSzerkezet partImpSzerkezet)
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("sorszam", partImpSzerkezet.Sorszam);
                repo.InsertOrUpdate("nev", partImpSzerkezet.Nev);
                repo.InsertOrUpdate("telepules", partImpSzerkezet.Telepules);
                repo.InsertOrUpdate("kezbesitesi_mod", partImpSzerkezet.KezbesitesiMod);
                repo.InsertOrUpdate("cim", partImpSzerkezet.Cim);
                repo.InsertOrUpdate("irsz", partImpSzerkezet.Irszam);
                repo.InsertOrUpdate("telefonszam", partImpSzerkezet.Telszam);
                repo.InsertOrUpdate("email", partImpSzerkezet.EMail);
                repo.InsertOrUpdate("ugyfeladat_1", partImpSzerkezet.Ugyfel1);
                repo.InsertOrUpdate("ugyfeladat_2", partImpSzerkezet.Ugyfel2);
                repo.InsertOrUpdate("partnerkod", partImpSzerkezet.Partnerkod);
                repo.InsertOrUpdate("kozterulet_nev", partImpSzerkezet.KozteruletNev);
                repo.InsertOrUpdate("kozterulet_jelleg", partImpSzerkezet.KozteruletJelleg);
                repo.InsertOrUpdate("kozterulet_hsz", partImpSzerkezet.Hazszam);
                repo.InsertOrUpdate("kezbesito_hely", partImpSzerkezet.KezbesitoHely);
                repo.InsertOrUpdate("megjegyzes", partImpSzerkezet.CimadatMegjegyzes);
                ctx.Commit();
            }
        }

        /// <summary>
        /// International partner import mapping: thirteen columns default to "A" to "M" in turn,
        /// and the note defaults to null; all keys carry the nemzetkozi_ prefix.
        /// </summary>
        public NemzetkoziPartnerImportSzerkezet GetNemzetkoziPartnerImportSzerkezet()
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                NemzetkoziPartnerImportSzerkezet partImpSzerkezet = new NemzetkoziPartnerImportSzerkezet();
                partImpSzerkezet.Sorszam = repo.GetErtek("nemzetkozi_sorszam", "A");
                partImpSzerkezet.Nev = repo.GetErtek("nemzetkozi_nev", "B");
                partImpSzerkezet.SzervezetNev = repo.GetErtek("nemzetkozi_szervezetnev", "C");
                partImpSzerkezet.OrszagKod = repo.GetErtek("nemzetkozi_orszagkod", "D");
                partImpSzerkezet.Telepules = repo.GetErtek("nemzetkozi_telepules", "E");
                partImpSzerkezet.Cim = repo.GetErtek("nemzetkozi_cim", "F");
                partImpSzerkezet.Irszam = repo.GetErtek("nemzetkozi_irsz", "G");
                partImpSzerkezet.Telszam = repo.GetErtek("nemzetkozi_telefonszam", "H");
                partImpSzerkezet.Fax = repo.GetErtek("nemzetkozi_fax", "I");
                partImpSzerkezet.EMail = repo.GetErtek("nemzetkozi_email", "J");
                partImpSzerkezet.Ugyfel1 = repo.GetErtek("nemzetkozi_ugyfeladat_1", "K");
                partImpSzerkezet.Ugyfel2 = repo.GetErtek("nemzetkozi_ugyfeladat_2", "L");
                partImpSzerkezet.Partnerkod = repo.GetErtek("nemzetkozi_partnerkod", "M");
                partImpSzerkezet.CimadatMegjegyzes = repo.GetErtek<string>("nemzetkozi_megjegyzes", null);
                return partImpSzerkezet;
            }
        }

        /// <summary>
        /// Writes the international partner import mapping back under the keys with the nemzetkozi_
        /// prefix.
        /// </summary>
        public void SaveNemzetkoziPartnerImportSzerkezet(NemzetkoziPartnerImportSzerkezet partImpSzerkezet)
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("nemzetkozi_sorszam", partImpSzerkezet.Sorszam);
                repo.InsertOrUpdate("nemzetkozi_nev", partImpSzerkezet.Nev);
                repo.InsertOrUpdate("nemzetkozi_szervezetnev", partImpSzerkezet.SzervezetNev);
                repo.InsertOrUpdate("nemzetkozi_orszagkod", partImpSzerkezet.OrszagKod);
                repo.InsertOrUpdate("nemzetkozi_telepules", partImpSzerkezet.Telepules);
                repo.InsertOrUpdate("nemzetkozi_cim", partImpSzerkezet.Cim);
                repo.InsertOrUpdate("nemzetkozi_irsz", partImpSzerkezet.Irszam);
                repo.InsertOrUpdate("nemzetkozi_telefonszam", partImpSzerkezet.Telszam);
                repo.InsertOrUpdate("nemzetkozi_fax", partImpSzerkezet.Fax);
                repo.InsertOrUpdate("nemzetkozi_email", partImpSzerkezet.EMail);
                repo.InsertOrUpdate("nemzetkozi_ugyfeladat_1", partImpSzerkezet.Ugyfel1);
                repo.InsertOrUpdate("nemzetkozi_ugyfeladat_2", partImpSzerkezet.Ugyfel2);
                repo.InsertOrUpdate("nemzetkozi_partnerkod", partImpSzerkezet.Partnerkod);
                repo.InsertOrUpdate("nemzetkozi_megjegyzes", partImpSzerkezet.CimadatMegjegyzes);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Returns the partner export file name from the local store, or null when none is stored.
        /// </summary>
        public string GetPartnerExpFileName()
        {
            string expFileName;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                expFileName = ctx.Beallitasok.GetErtek<string>("partner_exp_filenev", null);
            }
            return expFileName;
        }

        /// <summary>
        /// International variant of the partner export file name.
        /// </summary>
        public string GetNemzetkoziPartnerExpFileName()
        {
            string expFileName;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                expFileName = ctx.Beallitasok.GetErtek<string>($"{nemzetkozi_elotag}partner_exp_filenev", null);
            }
            return expFileName;
        }

        /// <summary>
        /// Returns the partner import file name, or null when none is stored.
        /// </summary>
        public string GetPartnerImpFileName()
        {
            string impFileName;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                impFileName = ctx.Beallitasok.GetErtek<string>("partner_imp_filenev", null);
            }
            return impFileName;
        }

        /// <summary>
        /// International variant of the partner import file name.
        /// </summary>
        public string GetNemzetkoziPartnerImpFileName()
        {
            string impFileName;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                impFileName = ctx.Beallitasok.GetErtek<string>($"{nemzetkozi_elotag}partner_imp_filenev", null);
            }
            return impFileName;
        }

        /// <summary>
        /// Stores the partner export file name as given and commits it.
        /// </summary>
        public void SavePartnerExpFileName(string filename)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate("partner_exp_filenev", filename);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Stores the international partner export file name.
        /// </summary>
        public void SaveNemzetkoziPartnerExpFileName(string filename)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate($"{nemzetkozi_elotag}partner_exp_filenev", filename);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Stores the partner import file name as given and commits it.
        /// </summary>
        public void SavePartnerImpFileName(string filename)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate("partner_imp_filenev", filename);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Stores the international partner import file name.
        /// </summary>
        public void SaveNemzetkoziPartnerImpFileName(string filename)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate($"{nemzetkozi_elotag}partner_imp_filenev", filename);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Returns the partner export column order after renaming the tokens megjegyzes_1 and
        /// megjegyzes_2 to ugyfeladat_1 and ugyfeladat_2. For example, "nev;megjegyzes_1" comes
        /// back as "nev;ugyfeladat_1". The stored value itself is not rewritten.
        /// </summary>
        public string GetPartnerExpOszlopSorrend()
        {
            string expOszlopSorrend;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                expOszlopSorrend = ctx.Beallitasok.GetErtek<string>("partner_exp_oszlopsorrend", null);

                // Replace works on substrings, so any occurrence of those tokens inside a longer
                // column name is renamed too; a null or empty value is returned unchanged.
                if (!string.IsNullOrEmpty(expOszlopSorrend))
                {
                    expOszlopSorrend = expOszlopSorrend.Replace("megjegyzes_1", "ugyfeladat_1");
                    expOszlopSorrend = expOszlopSorrend.Replace("megjegyzes_2", "ugyfeladat_2");
                }
            }
            return expOszlopSorrend;
        }

        /// <summary>
        /// International variant with the same renaming; in addition, it returns "" when the
        /// renamed string contains no "cim".
        /// </summary>
        public string GetNemzetkoziPartnerExpOszlopSorrend()
        {
            string expOszlopSorrend;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                expOszlopSorrend = ctx.Beallitasok.GetErtek<string>($"{nemzetkozi_elotag}partner_exp_oszlopsorrend", null);

                if (!string.IsNullOrEmpty(expOszlopSorrend))
                {
                    expOszlopSorrend = expOszlopSorrend.Replace("megjegyzes_1", "ugyfeladat_1");
                    expOszlopSorrend = expOszlopSorrend.Replace("megjegyzes_2", "ugyfeladat_2");

                    // Contains tests for the substring, so a column name such as "cimzett" also
                    // satisfies the check; a non-empty order without "cim" anywhere is discarded
                    // and returned as "".
                    if (!expOszlopSorrend.Contains("cim"))
                    {
                        expOszlopSorrend = "";
                    }
                }
            }
            return expOszlopSorrend;
        }

        /// <summary>
        /// Stores the partner export column order as given; the renaming in the getter is not
        /// applied on save.
        /// </summary>
        public void SavePartnerExpOszlopSorrend(string oszlopok)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate("partner_exp_oszlopsorrend", oszlopok);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Stores the international partner export column order.
        /// </summary>
        public void SaveNemzetkoziPartnerExpOszlopSorrend(string oszlopok)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate($"{nemzetkozi_elotag}partner_exp_oszlopsorrend", oszlopok);
                ctx.Commit();
            }
        }

        #endregion

        #region QR kód beállítások

        /// <summary>
        /// Reads the QR-code settings. The content list is stored as ';'-separated items, each
        /// "type,order,selected". The default "0,1,0;1,2,0;2,3,0;3,4,0" gives four items with types
        /// 0–3 in order 1–4, none of them selected.
        /// </summary>
        public QrKodBeallitasok GetQrKodBeallitasok()
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                QrKodBeallitasok qrKodBeallitasok = new QrKodBeallitasok();
                qrKodBeallitasok.IsAktiv = repo.GetErtek("QR_KOD_AKTIV", false);
                qrKodBeallitasok.SzabadSzoveg = repo.GetErtek("QR_KOD_SZABAD_SZOVEG", string.Empty);
                qrKodBeallitasok.Tartalom = new List<QrKodTartalomListaElem>();
                // Each item is split on ','. For example, "2,3,1" gives Tipus
                // (QrKodTartalomTipus)2, Sorszam 3 and Kivalasztva true.
                foreach (string s in repo.GetErtek("QR_KOD_TARTALOM", "0,1,0;1,2,0;2,3,0;3,4,0").Split(';'))
                {
                    QrKodTartalomListaElem lista = new QrKodTartalomListaElem();
                    string[] t = s.Split(',');
                    // An item that does not have exactly three parts, such as the empty item
                    // produced by a trailing ';', is still added, with the element's default
                    // values; a non-numeric part makes int.Parse throw.
                    if (t.Length == 3)
                    {
                        lista.Kivalasztva = t[2].Equals("1");
                        lista.Sorszam = int.Parse(t[1]);
                        lista.Tipus = (QrKodTartalomTipus)int.Parse(t[0]);
                    }
                    qrKodBeallitasok.Tartalom.Add(lista);
                }
                return qrKodBeallitasok;
            }
        }

        /// <summary>
        /// Writes the QR-code settings; the content list is serialised into the same
        /// "type,order,selected" format that GetQrKodBeallitasok parses, so the two methods
        /// round-trip.
        /// </summary>
        public void SaveQrKodBeallitas(QrKodBeallitasok pBeallitas)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("QR_KOD_AKTIV", pBeallitas.IsAktiv.ToString());
                repo.InsertOrUpdate("QR_KOD_SZABAD_SZOVEG", pBeallitas.SzabadSzoveg);
                // Type is written as its integer value and Kivalasztva as "1" or "0". For example,
                // Tipus 1, Sorszam 2 and selected give "1,2,1". Tartalom must not be null.
                repo.InsertOrUpdate("QR_KOD_TARTALOM", string.Join(";", pBeallitas.Tartalom.Select(k => $"{(int)k.Tipus},{k.Sorszam},{(k.Kivalasztva ? "1" : "0")}")));
                ctx.Commit();
            }
        }

        #endregion

        /// <summary>
        /// Multi-user mode flag shared by the whole process; SavAlapbeallitasok sets it from
        /// TobbFelhasznalosUzemmod.
        /// </summary>
        public static bool IsMultiUser
        {
            // Reports false until a value has been set.
            get { return _isMultiUser ?? false; }
            set
            {
                _isMultiUser = value;
                // Setting the flag also switches LockManager.IsMultiUserEnabled, so the two stay
                // in step only if the flag is changed through this property.
                LockManager.IsMultiUserEnabled = value;
            }
        }



        #region SMTP beállítások

        /// <summary>
        /// Reads the SMTP settings from the global store; the port defaults to 25, the server and
        /// user to "", and the flags to false.
        /// </summary>
        public SmtpBeallitasok GetSmtpBeallitasok()
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                // The password is obtained through GetSmtpPassword while the object is being
                // initialised, and that call can write to and commit the same unit of work, so
                // reading the settings may change the store.
                return new SmtpBeallitasok()
                {
                    bAuthNeeded = repo.GetErtek("SMTP_IS_NEED_AUTH", false),
                    smtpPassword = GetSmtpPassword(repo, ctx),
                    smtpPort = repo.GetErtek("SMTP_PORT", 25),
                    smtpServerName = repo.GetErtek("SMTP_SERVER_NAME", ""),
                    smtpUser = repo.GetErtek("SMTP_USER_NAME", ""),
                    sslEnabled = repo.GetErtek("SMTP_IS_SSL_ENABLED", false),
                    cramMD5 = repo.GetErtek("SMTP_IS_CRAMMD5_ENABLED", false),
                };
            }
        }

        /// <summary>
        /// Returns the SMTP password in plain text. A value in SMTP_PASSWORD_IMPORT takes
        /// precedence: it is encrypted into SMTP_PASSWORD, the import key is emptied, and the
        /// change is committed at once. Otherwise the stored encrypted value is decrypted. Any
        /// exception is logged and yields "".
        /// </summary>
        private string GetSmtpPassword(IBeallitasokRepository repo, UnitOfWorkGlobalDb ctx)
        {

            try
            {
                // A non-empty import value is consumed only once: after the commit below, later
                // reads find the import key empty and fall through to the encrypted value.
                string importPassword = repo.GetErtek("SMTP_PASSWORD_IMPORT", "");
                if (!string.IsNullOrEmpty(importPassword))
                {
                    // Stores the encrypted form and clears the import key in the same commit, so a
                    // failure before the commit keeps the import value for the next read.
                    repo.InsertOrUpdate("SMTP_PASSWORD", Crypto.Encription(importPassword, "SMTP_PASSWORD_ENCRYPTION_KEY_PLACEHOLDER"));
                    repo.InsertOrUpdate("SMTP_PASSWORD_IMPORT", string.Empty);
                    ctx.Commit();

                    // Returns the imported plain text directly, without decrypting what was just
                    // stored.
                    return importPassword;
                }

                // An empty stored value means no password and returns "" without calling
                // Decryption.
                string encodedPass = repo.GetErtek("SMTP_PASSWORD", "");
                if (string.IsNullOrEmpty(encodedPass))
                {
                    return string.Empty;
                }
                return Crypto.Decryption(encodedPass, "SMTP_PASSWORD_ENCRYPTION_KEY_PLACEHOLDER");
            }
            catch (Exception e)
            {
                // Only the exception message is logged; the caller receives an empty password and
                // cannot tell it apart from an unset one.
                Cimiratkitolto.Logic.Common.Logolas.Instance.Error(e.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Writes the SMTP settings to the global store; the password is encrypted with the same
        /// key string that GetSmtpPassword decrypts with, and a null password is stored as "".
        /// </summary>
        public void SaveSmtpBeallitasok(SmtpBeallitasok smtpBeallitasok)
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("SMTP_IS_NEED_AUTH", smtpBeallitasok.bAuthNeeded.ToString());
                // A null password is stored as an empty string, which GetSmtpPassword then reads
                // back as "" without decrypting.
                repo.InsertOrUpdate("SMTP_PASSWORD", smtpBeallitasok.smtpPassword != null ? Crypto.Encription(smtpBeallitasok.smtpPassword, "SMTP_PASSWORD_ENCRYPTION_KEY_PLACEHOLDER") : string.Empty);
                repo.InsertOrUpdate("SMTP_PORT", smtpBeallitasok.smtpPort.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("SMTP_SERVER_NAME", smtpBeallitasok.smtpServerName ?? string.Empty);
                // The user name is passed unchanged, unlike the server name, which turns null into
                // "".
                repo.InsertOrUpdate("SMTP_USER_NAME", smtpBeallitasok.smtpUser);
                repo.InsertOrUpdate("SMTP_IS_SSL_ENABLED", smtpBeallitasok.sslEnabled.ToString());
                repo.InsertOrUpdate("SMTP_IS_CRAMMD5_ENABLED", smtpBeallitasok.cramMD5.ToString());

                ctx.Commit();
            }
        }

        /// <summary>
        /// Field-by-field equality of two SMTP settings objects, including the plain-text
        /// passwords; false if either is null.
        /// </summary>
        public bool SmtpBeallitasEgyezik(SmtpBeallitasok a, SmtpBeallitasok b)
        {
            if (a == null || b == null)
            {
                return false;
            }

            if (a.bAuthNeeded != b.bAuthNeeded)
            {
                return false;
            }

            if (a.smtpPassword != b.smtpPassword)
            {
                return false;
            }

            if (a.smtpPort != b.smtpPort)
            {
                return false;
            }

            if (a.smtpServerName != b.smtpServerName)
            {
                return false;
            }

            if (a.smtpUser != b.smtpUser)
            {
                return false;
            }

            if (a.sslEnabled != b.sslEnabled)
            {
                return false;
            }

            if (a.cramMD5 != b.cramMD5)
            {
                return false;
            }

            return true;
        }

        #endregion

        #region Tájékoztató email beállítások

        /// <summary>
        /// Reads the e-mail template and the per-shipment template from the global store; both
        /// default to "".
        /// </summary>
        public TajekoztatoEmailBeallitasPostaTemplate GetTajekoztatoEmailBeallitasPostaTemplate()
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                var tajekoztatoEmailBeallitasPostaTemplate = new TajekoztatoEmailBeallitasPostaTemplate()
                {
                    Template = repo.GetErtek("TEBEALLPOSTA_TEMPLATE", ""),
                    KuldemenyTemplate = repo.GetErtek("TEBEALLPOSTA_KULDTEMPLATE", "")
                };
                return tajekoztatoEmailBeallitasPostaTemplate;
            }
        }

        /// <summary>
        /// Builds the notification e-mail HTML. It fills the |TEXT| and |CIMZETT| placeholders and
        /// replaces |TABLE| with a table of one row per shipment plus a totals row. It returns null
        /// when the template is empty or the shipment list is null or empty. KuldemenyTemplate is
        /// not used here.
        /// </summary>
        public string TajekoztatoEmailLegeneralasa(TajekoztatoEmailBeallitas tajekoztatoEmailBeallitas, TajekoztatoEmailBeallitasPostaTemplate postatemplate, List<Kuldemeny> kuldemenyek)
        {
            if (string.IsNullOrEmpty(postatemplate.Template))
            {
                return null;
            }

            string cimzett;
            // The addressee name comes from the first shipment only; every shipment in the list is
            // expected to go to the same recipient.
            if (kuldemenyek != null && kuldemenyek.Count > 0)
            {
                cimzett = kuldemenyek[0].CimzettNev;
            }
            else
            {
                return null;
            }

            string html = postatemplate.Template;
            // Replace swaps every occurrence of the placeholder, so a template may use |TEXT| or
            // |CIMZETT| more than once.
            html = html.Replace("|TEXT|", tajekoztatoEmailBeallitas.HtmlCustom);
            html = html.Replace("|CIMZETT|", cimzett);

            // Running totals over all rows: fees, cash-on-delivery amounts, and vegosszNetsuly,
            // which sums the per-row totals.
            int vegosszDij = 0;
            int vegosszNetsuly = 0;
            int vegosszUtanvetel = 0;
            string nyomkovetesekURL = "";
            StringBuilder htmlTable = new StringBuilder();

            // Header row of the table; the cash-on-delivery column title comes from the Hungarian
            // UI string UTANVETEL.
            htmlTable.AppendLine("<BR/><TABLE style='border:1px solid green;width:650px;' ><TR>");
            htmlTable.AppendLine($"<TD>Küldeményazonosító</TD><TD style='text-align:right;'>Címzett fizet (portó)</TD><TD style='text-align:right;'>{Lokalizacio.Instance.GetUIStringMagyar("UTANVETEL")}</TD><TD style='text-align:right;'>Összesen</TD></TR>");

            foreach (Kuldemeny k in kuldemenyek)
            {
                int dij = 0;
                int utanvet = 0;
                int osszsegDij = 0;

                // When the cash-on-delivery amount already includes the fee (IsFizDijalNoveltUv),
                // that increased amount is shown and the fee column stays 0, so the fee is not
                // counted twice. Otherwise the plain amount is shown, plus FizDij when the
                // addressee pays.
                if (k.IsFizDijalNoveltUv)
                {
                    utanvet = Convert.ToInt32(k.FizDijjalNoveltUv);
                }
                else
                {
                    utanvet = Convert.ToInt32(k.Utanvetel);
                    if (k.IsCimzettFizet)
                    {
                        dij = Convert.ToInt32(k.FizDij);
                    }
                }
                // Row total as fee plus cash-on-delivery. For example, Utanvetel 5000 with
                // IsCimzettFizet and FizDij 1200 gives 1200, 5000 and 6200.
                osszsegDij = Convert.ToInt32(dij + utanvet);

                // Collects the short tracking IDs into one list joined by "%2C", the URL-encoded
                // comma. For example, IDs A and B give "A%2CB" for the combined tracking link.
                if (nyomkovetesekURL.Length > 0)
                {
                    nyomkovetesekURL += $"%2C{k.RagszamRovid}";
                }
                else
                {
                    nyomkovetesekURL = k.RagszamRovid;
                }

                // Each row links the shipment's Azonosito to the tracking page of its
                // RagszamRovid; amounts are printed as whole forints.
                htmlTable.AppendLine($"<TR><TD><a title='Ellenőrzés a Magyar Posta nyomkövetési oldalán.' href='{NyomkovetesURL(k.RagszamRovid)}'>{k.Azonosito}</a></TD><TD style='text-align:right;' >{dij} Ft</TD><TD style='text-align:right;' >{utanvet} Ft</TD><TD style='text-align:right;' >{osszsegDij} Ft</TD></TR>");

                vegosszDij += dij;
                vegosszUtanvetel += utanvet;
                vegosszNetsuly += osszsegDij;
            }
            htmlTable.AppendLine("<TR><TD height='20px'></TD></TR>");
            // The totals row links all collected IDs at once and shows the number of shipments and
            // the three sums.
            htmlTable.AppendLine($"<TR><TD><a title='Összes csomag ellenőrzése a Magyar Posta nyomkövetési oldalán.' href='{NyomkovetesURL(nyomkovetesekURL)}'><b>Összesen: ({kuldemenyek.Count} db küldemény)</b></a></TD><TD style='text-align:right;' >{vegosszDij} Ft</TD><TD style='text-align:right;' >{vegosszUtanvetel} Ft</TD><TD style='text-align:right;' ><b>Mindösszesen: {vegosszNetsuly} Ft</b></TD></TR>");
            htmlTable.Append("</TABLE>");

            // The finished table replaces |TABLE|; a template without that placeholder gets no
            // table.
            return html.Replace("|TABLE|", htmlTable.ToString());
        }

        /// <summary>
        /// International counterpart of TajekoztatoEmailLegeneralasa with the same null rules and
        /// amount logic; the tracking links and the combined ID list use Azonosito instead of a
        /// short tracking ID.
        /// </summary>
        public string NemzetkoziTajekoztatoEmailLegeneralasa(TajekoztatoEmailBeallitas tajekoztatoEmailBeallitas, TajekoztatoEmailBeallitasPostaTemplate postatemplate, List<NemzetkoziKuldemeny> kuldemenyek)
        {
            if (string.IsNullOrEmpty(postatemplate.Template))
            {
                return null;
            }

            string cimzett;
            if (kuldemenyek != null && kuldemenyek.Count > 0)
            {
                cimzett = kuldemenyek[0].CimzettNev;
            }
            else
            {
                return null;
            }

            string html = postatemplate.Template;
            html = html.Replace("|TEXT|", tajekoztatoEmailBeallitas.HtmlCustom);
            html = html.Replace("|CIMZETT|", cimzett);

            int vegosszDij = 0;
            int vegosszNetsuly = 0;
            int vegosszUtanvetel = 0;
            string nyomkovetesekURL = "";
            StringBuilder htmlTable = new StringBuilder();

            htmlTable.AppendLine("<BR/><TABLE style='border:1px solid green;width:650px;' ><TR>");
            htmlTable.AppendLine($"<TD>Küldeményazonosító</TD><TD style='text-align:right;'>Címzett fizet (portó)</TD><TD style='text-align:right;'>{Lokalizacio.Instance.GetUIStringMagyar("UTANVETEL")}</TD><TD style='text-align:right;'>Összesen</TD></TR>");

            foreach (NemzetkoziKuldemeny k in kuldemenyek)
            {
                int dij = 0;
                int utanvet = 0;
                int osszeg = 0;

                if (k.IsFizDijalNoveltUv)
                {
                    utanvet = Convert.ToInt32(k.FizDijjalNoveltUv);
                }
                else
                {
                    utanvet = Convert.ToInt32(k.Utanvetel);
                    if (k.IsCimzettFizet)
                    {
                        dij = Convert.ToInt32(k.FizDij);
                    }
                }
                // Row total as fee plus cash-on-delivery, the same rule as in the domestic
                // version.
                osszeg = Convert.ToInt32(dij + utanvet);

                if (nyomkovetesekURL.Length > 0)
                {
                    // The international list is joined with "%2C" like the domestic one, but from
                    // Azonosito values.
                    nyomkovetesekURL += $"%2C{k.Azonosito}";
                }
                else
                {
                    nyomkovetesekURL = k.Azonosito;
                }

                htmlTable.AppendLine($"<TR><TD><a title='Ellenőrzés a Magyar Posta nyomkövetési oldalán.' href='{NyomkovetesURL(k.Azonosito)}'>{k.Azonosito}</a></TD><TD style='text-align:right;' >{dij} Ft</TD><TD style='text-align:right;' >{utanvet} Ft</TD><TD style='text-align:right;' >{osszeg} Ft</TD></TR>");

                vegosszDij += dij;
                vegosszUtanvetel += utanvet;
                vegosszNetsuly += osszeg;
            }
            htmlTable.AppendLine("<TR><TD height='20px'></TD></TR>");
            htmlTable.AppendLine($"<TR><TD><a title='Összes csomag ellenőrzése a Magyar Posta nyomkövetési oldalán.' href='{NyomkovetesURL(nyomkovetesekURL)}'><b>Összesen: ({kuldemenyek.Count} db küldemény)</b></a></TD><TD style='text-align:right;' >{vegosszDij} Ft</TD><TD style='text-align:right;' >{vegosszUtanvetel} Ft</TD><TD style='text-align:right;' ><b>Mindösszesen: {vegosszNetsuly} Ft</b></TD></TR>");
            htmlTable.Append("</TABLE>");

            return html.Replace("|TABLE|", htmlTable.ToString());
        }

        /// <summary>
        /// Reads whether the notification e-mail is active (default false) and its custom HTML text
        /// (default ""), from the local store.
        /// </summary>
        public TajekoztatoEmailBeallitas GetTajekoztatoEmailBeallitas()
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                var tajekoztatoEmailBeallitas = new TajekoztatoEmailBeallitas()
                {
                    Aktiv = repo.GetErtek("TEBEALL_AKTIV", false),
                    HtmlCustom = repo.GetErtek("TEBEALL_HTML", "")
                };
                return tajekoztatoEmailBeallitas;
            }
        }

        /// <summary>
        /// Writes the notification e-mail flag and text; a null text is stored as "".
        /// </summary>
        public void SaveTajekoztatoEmailBeallitas(TajekoztatoEmailBeallitas tajekoztatoEmailBeallitas)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("TEBEALL_AKTIV", tajekoztatoEmailBeallitas.Aktiv.ToString());
                repo.InsertOrUpdate("TEBEALL_HTML", string.IsNullOrEmpty(tajekoztatoEmailBeallitas.HtmlCustom) ? "" : tajekoztatoEmailBeallitas.HtmlCustom);
                ctx.Commit();
            }
        }

        /// <summary>
        /// Equality of two notification e-mail settings over Aktiv and HtmlCustom; false if either
        /// is null.
        /// </summary>
        public bool TajekoztatoEmailBeallitasEgyezik(TajekoztatoEmailBeallitas a, TajekoztatoEmailBeallitas b)
        {
            if (a == null || b == null)
            {
                return false;
            }

            if (a.Aktiv != b.Aktiv)
            {
                return false;
            }

            if (a.HtmlCustom != b.HtmlCustom)
            {
                return false;
            }

            return true;
        }
        #endregion

        #region EPF küldés beállítások

        /// <summary>
        /// Reads the electronic dispatch-list sending settings; the channel defaults to
        /// EfjCsatorna.Email, stored as an integer, and the target folder defaults to USER\EFJ
        /// under the install path.
        /// </summary>
        public EfjKuldesBeallitas GetEfjKuldesBeallitas()
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                var efjKuldesBeallitas = new EfjKuldesBeallitas()
                {
                    Csatorna = (EfjCsatorna)repo.GetErtek("EFJKULD_TIPUS", (int)EfjCsatorna.Email),
                    CelMappa = repo.GetErtek("EFJKULD_CELMAPPA", $@"{Model.Infrastructure.ApplicationInstallPath}\USER\EFJ"),
                    BizonylatNyomtatas = repo.GetErtek("EFJKULD_BIZONYLATNYOMTATAS", false),
                    EFJAutoKuldes = repo.GetErtek("EFJKULD_EFJAUTOKULDES", true)

                };
                return efjKuldesBeallitas;
            }
        }

        /// <summary>
        /// Writes the sending settings; the channel is stored as its integer value and a null or
        /// empty folder as "".
        /// </summary>
        public void SaveEfjKuldesBeallitas(EfjKuldesBeallitas efjKuldesBeallitas)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("EFJKULD_TIPUS", ((int)efjKuldesBeallitas.Csatorna).ToString());
                repo.InsertOrUpdate("EFJKULD_CELMAPPA", string.IsNullOrEmpty(efjKuldesBeallitas.CelMappa) ? string.Empty : efjKuldesBeallitas.CelMappa);
                repo.InsertOrUpdate("EFJKULD_BIZONYLATNYOMTATAS", efjKuldesBeallitas.BizonylatNyomtatas.ToString());
                repo.InsertOrUpdate("EFJKULD_EFJAUTOKULDES", efjKuldesBeallitas.EFJAutoKuldes.ToString());
                ctx.Commit();
            }
        }

        /// <summary>
        /// Equality of two sending settings over four fields; false if either is null.
        /// </summary>
        public bool EFJKuldesBeallitasEgyezik(EfjKuldesBeallitas a, EfjKuldesBeallitas b)
        {
            if (a == null || b == null)
            {
                return false;
            }

            if (a.BizonylatNyomtatas != b.BizonylatNyomtatas)
            {
                return false;
            }

            if (a.CelMappa != b.CelMappa)
            {
                return false;
            }

            if (a.EFJAutoKuldes != b.EFJAutoKuldes)
            {
                return false;
            }

            if (a.Csatorna != b.Csatorna)
            {
                return false;
            }

            return true;
        }

        #endregion

        #region Tértivevény

        /// <summary>
        /// Reads the return-receipt layout: portrait by default (IsAllo true) with zero X and Y
        /// offsets.
        /// </summary>
        public TertivevenyBeallitasok GetTertivevenyBeallitasok()
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                var tertivevenyBeallitasok = new TertivevenyBeallitasok()
                {
                    IsAllo = repo.GetErtek("TERTIVEVENY_IS_ALLO", true),
                    XEltolas = repo.GetErtek("TERTIVEVENY_X_ELTOLAS", 0),
                    YEltolas = repo.GetErtek("TERTIVEVENY_Y_ELTOLAS", 0),
                };
                return tertivevenyBeallitasok;
            }
        }

        /// <summary>
        /// Writes the return-receipt layout; the offsets are formatted with the invariant culture.
        /// </summary>
        public void SaveTertivevenyBeallitasok(TertivevenyBeallitasok tertivevenyBeallitasok)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("TERTIVEVENY_IS_ALLO", tertivevenyBeallitasok.IsAllo.ToString());
                repo.InsertOrUpdate("TERTIVEVENY_X_ELTOLAS", tertivevenyBeallitasok.XEltolas.ToString(CultureInfo.InvariantCulture));
                repo.InsertOrUpdate("TERTIVEVENY_Y_ELTOLAS", tertivevenyBeallitasok.YEltolas.ToString(CultureInfo.InvariantCulture));
                ctx.Commit();
            }
        }

        /// <summary>
        /// Equality of two return-receipt settings over IsAllo and both offsets; false if either is
        /// null.
        /// </summary>
        public bool TertitevenyBeallitasEgyezik(TertivevenyBeallitasok a, TertivevenyBeallitasok b)
        {
            if (a == null || b == null)
            {
                return false;
            }

            if (a.IsAllo != b.IsAllo)
            {
                return false;
            }

            if (a.XEltolas != b.XEltolas)
            {
                return false;
            }

            if (a.YEltolas != b.YEltolas)
            {
                return false;
            }

            return true;
        }

        #endregion

        #region Egyéb metódusok

        /// <summary>
        /// Holds no resources, since each method creates and disposes its own unit of work; it
        /// exists so the manager can be used in a using block.
        /// </summary>
        public void Dispose()
        {

        }

        /// <summary>
        /// Előállítja egy csomag ellenőrzését célzó URL-t
        /// </summary>
        /// <param name="sRovidAzonosito">A csomag rövid azonosítója, amit a címzettnek kapnie kell, előtte szóköz, tagolójel és minden egyéb nem szükséges</param>
        /// <returns>A teljes URL link a Magyar Posta megadott küldeményt vizsgáló aloldala</returns>
        public static string NyomkovetesURL(string sRovidAzonosito)
        {
            // sRovidAzonosito is inserted after ids= without URL encoding, which is why the e-mail
            // methods join several IDs with the already encoded "%2C".
            return $"https://posta.hu/ugyfelszolgalat/nyomkovetes?ids={sRovidAzonosito}";
        }

        #endregion

        #region Képernyőméret-beállítások

        /// <summary>
        ///  Visszaadja a képernyőfelbontás-beállítást, amit az indításkor kell használni, 
        /// </summary>
        public int GetKezdetiBeallitasok()
        {
            // The -1 start value is always overwritten by the read below, whose default is 0, so
            // -1 is never returned.
            int allapot = -1;
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                allapot = repo.GetErtek("KEZDETI_BEALLITAS", 0);
            }
            return allapot;
        }

        /// <summary>
        /// Elmenti a képernyőfelbontás-beállítást, amit az indításkor kell használni, 
        /// </summary>
        /// <param name="allapot">Kezdeti beállítás állapota</param>
        public void SaveKezdetiBeallitasok(int allapot)
        {
            // Stores the start-up state in the global store, formatted with the invariant culture.
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                repo.InsertOrUpdate("KEZDETI_BEALLITAS", allapot.ToString(CultureInfo.InvariantCulture));
                ctx.Commit();
            }
        }
        #endregion

        #region RadGrid oszlopbeállítások

        /// <summary>
        /// Telepre vonatkozó RadGrid oszlopsorrend lekérdezése. 
        /// </summary>
        /// <returns>Visszaadja az adatbázisban tárolt oszlopok adatait</returns>
        public string GetRadGridOszlopSorrend(string gridName)
        {
            // gridName is used directly as the settings key, so it must be unique among all local
            // keys; the result is null when nothing is stored.
            string oszlopok = string.Empty;
            using (var ctx = new UnitOfWorkLocalDb())
            {
                oszlopok = ctx.Beallitasok.GetErtek<string>(gridName, null);
            }
            return oszlopok;
        }

        /// <summary>
        /// A telepen tárolt oszlopsorrend elmentése.
        /// </summary>
        /// <param name="oszlopok">Az oszlopok felsorolása (az oszlopok rendezése alapján)</param>
        public void SaveRadGridOszlopSorrend(string oszlopok, string gridName)
        {
            // Stores the column string under the grid's name in the local store and commits it.
            using (var ctx = new UnitOfWorkLocalDb())
            {
                ctx.Beallitasok.InsertOrUpdate(gridName, oszlopok);
                ctx.Commit();
            }
        }

        #endregion

        #region Ablakbeállítások

        public void SaveAblakMeret(AblakBeallitas ab)
        {
            using (var ctx = new UnitOfWorkLocalDb())
            {
                // Stored as "width,height,maximized". For example, 1024, 768 and true give
                // "1024,768,True". The invariant culture writes '.' as the decimal point, so a
                // fractional size cannot add an extra comma.
                ctx.Beallitasok.InsertOrUpdate("ABLAK_MERET", $"{ab.Width.ToString(CultureInfo.InvariantCulture)},{ab.Height.ToString(CultureInfo.InvariantCulture)},{ab.IsMaximazed}");
                ctx.Commit();
            }
        }

        /// <summary>
        /// Returns the saved window size, or null when nothing is stored or the value does not have
        /// exactly three comma-separated parts.
        /// </summary>
        public AblakBeallitas GetAblakMeret()
        {
            AblakBeallitas ab = null;

            using (var ctx = new UnitOfWorkLocalDb())
            {

                string bekeretezes = ctx.Beallitasok.GetErtek<string>("ABLAK_MERET", null);
                if (!string.IsNullOrEmpty(bekeretezes))
                {
                    string[] vonalak = bekeretezes.Split(',');
                    // Only a three-part value is parsed; a malformed number or flag makes Parse
                    // throw rather than return null.
                    if (vonalak.Length == 3)
                    {
                        ab = new AblakBeallitas();
                        ab.Width = double.Parse(vonalak[0], CultureInfo.InvariantCulture);
                        ab.Height = double.Parse(vonalak[1], CultureInfo.InvariantCulture);
                        // bool.Parse accepts the "True"/"False" text written by bool.ToString in
                        // SaveAblakMeret.
                        ab.IsMaximazed = bool.Parse(vonalak[2]);
                    }
                }
            }
            return ab;
        }

        #endregion

        #region Küldeményvilágító beállítások

        /// <summary>
        /// Reads a single flag from the global store, which turns on automatic shipment-type
        /// selection in the wizard; it defaults to false.
        /// </summary>
        public KuldemenyVarazsloBeallitasok GetKuldemenyVarazsloBeallitasok()
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;
                return new KuldemenyVarazsloBeallitasok()
                {
                    AutomatikusKuldemenyTipusValsztas = repo.GetErtek("KULDVARAZSLO_AUTOMATIKUS_TIPUSVALASZTAS", false),
                };
            }
        }

        #endregion

        #region Méret beállítások
        /// <summary>
        /// Builds the list of size categories from every global key that starts with "MERET". Each
        /// value is three numbers separated by 'x'; each number is divided by 10 and truncated, the
        /// three are sorted ascending, and the list is ordered by volume.
        /// </summary>
        public List<MeretBeallitas> GetMeretBeallitasok()
        {
            using (var ctx = new UnitOfWorkGlobalDb())
            {
                var repo = ctx.Beallitasok;

                List<MeretBeallitas> lista = new List<MeretBeallitas>();
                foreach (var kulcs in repo.Find(b => b.Kulcs.StartsWith("MERET")))
                {
                    // The category is the text between the first and second '_' of the key; a key
                    // without '_' makes the index access throw.
                    string darabolt = kulcs.Kulcs.Split('_')[1];

                    // ToLower lets both "x" and "X" separate the numbers; a value that does not
                    // give exactly three parts is skipped.
                    string[] meretek = kulcs.Ertek.ToLower().Split('x');
                    if (meretek.Length == 3)
                    {
                        MeretBeallitas mb = new MeretBeallitas() { Kategoria = darabolt };
                        // Decimal.ToInt32 truncates toward zero. For example, "305x200x95" gives
                        // 30, 20 and 9; decimal.Parse uses the current culture.
                        int[] tmb = new[]
                        {
                            Decimal.ToInt32(decimal.Parse(meretek[0])/10),
                            Decimal.ToInt32(decimal.Parse(meretek[1])/10),
                            Decimal.ToInt32(decimal.Parse(meretek[2])/10)
                        };
                        // Sorting makes X the smallest and Z the largest dimension, whatever the
                        // stored order was; the example above becomes X 9, Y 20, Z 30.
                        Array.Sort(tmb);
                        mb.X = tmb[0];
                        mb.Y = tmb[1];
                        mb.Z = tmb[2];
                        lista.Add(mb);
                    }
                }
                // Ordered by X*Y*Z, so the smallest category comes first; categories of equal
                // volume keep their order from the query.
                return lista.OrderBy(f => f.X * f.Y * f.Z).ToList();
            }
        }

        #endregion
    }
}
