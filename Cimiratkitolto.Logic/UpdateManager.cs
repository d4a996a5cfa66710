/*
 * Keeps one shared instance that runs the program's online update cycle. A timer calls
 * CheckForUpdates, which asks the update service, on a thread-pool thread, about each download
 * type that has no running download task and whose recorded last time is older than the cutoff. A
 * YesPlease answer chains a second service call for the download address and hands that address to
 * DownloadManager; a finished task records the time and may raise NeedTorzsUpdate. Last times live
 * in _lastDownloads and in the local and global settings tables, and a count of in-flight service
 * calls drives LekerdezesFolyamatban and re-arms the timer. Separately, UpdateGlobalData and
 * UpdateLocalData load already downloaded files from disk, and UpdateSoftware starts the newest
 * downloaded installer through an elevated helper process.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.IO;
using System.Security.Principal;
using System.Configuration;
using System.ServiceModel;
using Cimiratkitolto.Logic.Download;
using System.Collections.Generic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using System.Globalization;
using Cimiratkitolto.Logic.UgyfelFajl;
using System.Security.Cryptography;
using System.Windows;
using Microsoft.Win32;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Singleton: the constructor is private and the instance is created by the static _instance
    /// field initializer; the Instance getter creates one only if that field is still null.
    /// </summary>
    public class UpdateManager
    {
        /// <summary>
        /// Uninstall registry key whose InstallLocation value becomes _installPath, the install
        /// target passed to the setup helper; it is looked up in the default registry view first
        /// and in the 64-bit view second.
        /// </summary>
        private const string AppRegKey =
            @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\Cimiratkitolto_is1";

        /// <summary>
        /// Install folder read from the registry, without a trailing backslash; stays null when the
        /// key is missing or reading it fails.
        /// </summary>
        private readonly string _installPath;

        /// <summary>
        /// Two-letter language code passed last on the setup helper's command line, e.g. "hu" taken
        /// from a stored "hu-HU".
        /// </summary>
        private readonly string _lang;

        /// <summary>
        /// Last check or download time per DownloadType. It is rebuilt from the settings tables at
        /// the start of every CheckForUpdates and updated by LekerdezesIdopontRogzites, both under
        /// _lekerdezesIdpopontLock; the Begin* service methods send their type's entry as the
        /// last-update date.
        /// </summary>
        private Dictionary<DownloadType, DateTime> _lastDownloads;

        /// <summary>
        /// Consecutive-failure counters, one per kind of service call: each is incremented before
        /// its call, reset to zero after a successful call and compared with
        /// _maxOnlineUpdateCheckTryCount in the catch block. The two global counters are shared by
        /// all ten global data types, so failures of different types add up.
        /// </summary>
        private int _tryCountCheckForLocalUpdate;
        private int _tryCountCheckForUpdateGlobal;
        private int _tryCountCheckForUpdateSoftware;
        private int _tryCountLocalUpdate;
        private int _tryCountUpdateGlobal;
        private int _tryCountUpdateSoftware;

        /// <summary>
        /// Runs when the type is first used, through the static _instance initializer. The registry
        /// part sits in a try, so a missing or unreadable key only leaves _installPath null; the
        /// language read that follows has no try around it, so an exception from the global
        /// database leaves the constructor.
        /// </summary>
        private UpdateManager()
        {
            // Assigned first so the lock object exists before any method that locks on it can run.
            _lekerdezesIdpopontLock = new object();
            try
            {
                // OpenSubKey on the default view returns null when the key is absent there, so the
                // 64-bit view is tried next; a 32-bit process on 64-bit Windows sees the
                // redirected branch by default.
                var rk = Registry.LocalMachine.OpenSubKey(AppRegKey, false) ??
                         RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, (RegistryView.Registry64))
                             .OpenSubKey(AppRegKey, false);
                if (rk == null)
                {
                    this._installPath = null;
                }
                else
                {
                    // Host machine name from the global settings key ALAPBEALL_HOST_MACHINE_NAME,
                    // or the empty string when that setting is absent.
                    string sWirteMachine = String.Empty;
                    using (var iuow = new UnitOfWorkGlobalDb())
                    {
                        IBeallitasokRepository xoRepositoryBeallitas = iuow.Beallitasok;
                        sWirteMachine = xoRepositoryBeallitas.GetErtek("ALAPBEALL_HOST_MACHINE_NAME", string.Empty);
                        Logolas.Instance.InfoFormat("Install MachineName: {0}", sWirteMachine);
                        Logolas.Instance.InfoFormat("Current MachineName: {0}", System.Environment.MachineName);

                       // A missing InstallLocation value makes GetValue return null and ToString
                       // throw, which the outer catch logs. TrimEnd strips trailing backslashes,
                       // so "C:\App\" becomes "C:\App".
                       _installPath = rk
                        .GetValue("InstallLocation")
                        .ToString()
                        .TrimEnd('\\');

                        Logolas.Instance.InfoFormat("InstallLocation: {0}", _installPath);
                        String moduleName = Process.GetCurrentProcess().MainModule.ModuleName;
                        Logolas.Instance.InfoFormat("ModuleName: {0}", moduleName);

                        Logolas.Instance.InfoFormat("AppPath: {0}", Infrastructure.ApplicationInstallPath);
                        // String.Compare here is case-sensitive, so "PC1" and "pc1" count as
                        // different machines. This machine is recorded as host when no name is
                        // stored or another name is stored, but only if the program runs from a
                        // local drive.
                        if (String.IsNullOrEmpty(sWirteMachine) || (String.Compare(sWirteMachine, System.Environment.MachineName) != 0))
                        {
                            // A run from a network drive or UNC path leaves the stored host name
                            // as it is.
                            if (!IsNetworkPath(Infrastructure.ApplicationInstallPath))
                            {
                                sWirteMachine = System.Environment.MachineName;
                                xoRepositoryBeallitas.InsertOrUpdate("ALAPBEALL_HOST_MACHINE_NAME", sWirteMachine);
                                iuow.Commit();
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any registry or database failure in the block above lands here; _installPath
                // keeps null unless its assignment had already run.
                Logolas.Instance.Error("Váratlan hiba történt a registry elérése közben!", ex);
            }

            using (var iuow = new UnitOfWorkGlobalDb())
            {
                // Stored language setting, "hu-HU" when absent.
                _lang = iuow.Beallitasok.GetErtek("NYELV", "hu-HU");
            }

            // Keeps the first two characters, e.g. "en-US" → "en"; null or a one-character value
            // falls back to "hu".
            if (_lang != null && _lang.Length >= 2)
                _lang = _lang.Substring(0, 2);
            else
                _lang = "hu";

            try
            {
                // Convert.ToBoolean returns false for a missing key, so the timer exists only when
                // OnLineMode parses as true; a value that is not a boolean throws, is swallowed,
                // and also leaves no timer.
                if (Convert.ToBoolean(ConfigurationManager.AppSettings["OnLineMode"]))
                {
                    // A due time of -1 creates the timer stopped. Change is called only in the
                    // LekerdezesFolyamatban setter and in CheckTimerCallback, so the periodic
                    // cycle begins only after CheckForUpdates has started at least one service
                    // call and the in-flight count has dropped back to zero.
                    this._updateCheckTimer = new System.Threading.Timer(CheckTimerCallback, null, -1, -1);
                }
            }
            catch
            {
            }
            // A missing setting converts to 0, which turns the retry limit off in every Begin*
            // catch block because they test for a value above zero; a non-numeric value throws
            // here and keeps the default 3.
            try
            { _maxOnlineUpdateCheckTryCount = Convert.ToInt32(ConfigurationManager.AppSettings["MaxOnlineUpdateCheckTryCount"]); }
            catch { }

            try
            {
                // The setting is in minutes: 30 becomes 30 * 60 * 1000 = 1,800,000 ms. A missing
                // key gives 0 and a negative value stays negative; the scheduling code raises
                // either to the 600,000 ms floor. A non-numeric value falls to the catch and means
                // one hour.
                OnlineUpdateCheckDelay = Convert.ToInt32(ConfigurationManager.AppSettings["OnlineUpdateCheckDelay"]);
                if (OnlineUpdateCheckDelay > 0)
                {
                    OnlineUpdateCheckDelay = OnlineUpdateCheckDelay * 60 * 1000;
                }
            }
            catch
            {
                OnlineUpdateCheckDelay = 3600000;
            }
        }

        /// <summary>
        /// Set true by BeginUpdateGlobalData or BeginUpdateLocalData when at least one file was
        /// loaded and deleted; each run first resets it to false, so it reflects only the most
        /// recent run.
        /// </summary>
        public bool VoltAdatBetoltes { get; set; }

        public static string UpdateKonyvtarPath
        {
            get { return String.Format("{0}\\updates", Infrastructure.ApplicationInstallPath); }
        }

        /// <summary>
        /// Folder scanned by BeginUpdateGlobalData and used as the target of global data downloads,
        /// "&lt;install path&gt;\torzs".
        /// </summary>
        public static string GlobalKonyvtarPath
        {
            get { return String.Format("{0}\\torzs", Infrastructure.ApplicationInstallPath); }
        }

        /// <summary>
        /// Paths that begin with '/' or '\', such as UNC shares, count as network paths without a
        /// drive lookup; any other path is judged by the DriveType of its root, so a mapped network
        /// drive letter also counts. A relative path has an empty root, for which the DriveInfo
        /// constructor throws, and a null path throws at StartsWith.
        /// </summary>
        public bool IsNetworkPath(string path)
        {

            if ((!path.StartsWith("/")) & (!path.StartsWith("\\")))
            {
                var pathRoot = Path.GetPathRoot(path);
                var info = new DriveInfo(pathRoot);
                return info.DriveType == DriveType.Network;
            }
            return true;
        }

        /// <summary>
        /// True when the program runs from a local drive; UpdateSoftware refuses to run otherwise,
        /// and the constructor records a host name only in that case.
        /// </summary>
        public bool IsHost
        {

            get
            {
                return !IsNetworkPath(Infrastructure.ApplicationInstallPath);
            }
        }


        #region Online update
        /// <summary>
        /// Returns the instance created by the static initializer; the null-coalescing branch
        /// builds one only if that field is still null, and it takes no lock.
        /// </summary>
        public static UpdateManager Instance
        {
            get { return _instance ?? (_instance = new UpdateManager()); }
        }

        /// <summary>
        /// Delay in milliseconds between update cycles; the default of 3,600,000 ms is one hour,
        /// replaced in the constructor from the OnlineUpdateCheckDelay setting.
        /// </summary>
        private int OnlineUpdateCheckDelay = 3600000; // 1 óra

        /// <summary>
        /// Number of service calls currently running; changed only under lock(this) by
        /// IncrementAktivServiceHivasok and DecrementAktivServiceHivasok.
        /// </summary>
        private int _aktivServiceHivasok;

        /// <summary>
        /// Highest version among the running program and the installers in the updates folder. It
        /// is set only by GetUpdateToInstall and is sent as the current version in software update
        /// requests, so it stays null until GetUpdateToInstall has run at least once in this
        /// process.
        /// </summary>
        private string _latestVersion;
        /// <summary>
        /// Consecutive failures after which a Begin* call reports DoNothing instead of TryLater;
        /// zero or less disables the limit.
        /// </summary>
        private readonly int _maxOnlineUpdateCheckTryCount = 3;

        /// <summary>
        /// Guards every write to _lastDownloads together with the matching settings rows.
        /// </summary>
        private readonly object _lekerdezesIdpopontLock;

        /// <summary>
        /// One-shot timer: every Change uses an infinite period, so each tick must be re-armed
        /// explicitly. It is null when OnLineMode is not true.
        /// </summary>
        private readonly System.Threading.Timer _updateCheckTimer;

        private bool _lekerdezesFolyamatban;

        /// <summary>
        /// True while at least one service call is in flight.
        /// </summary>
        public bool LekerdezesFolyamatban
        {
            get { return _lekerdezesFolyamatban; }
            // The event is raised only on an actual change, and because callers hold lock(this),
            // handlers run on the worker thread inside that lock. On the change to false the timer
            // is re-armed for the configured delay, with 600,000 ms as the minimum.
            private set
            {
                if (_lekerdezesFolyamatban != value)
                {
                    _lekerdezesFolyamatban = value;
                    this.OnLekerdezesFolyamatbanChanged();
                    if (_lekerdezesFolyamatban == false)
                    {
                        if (OnlineUpdateCheckDelay < 600000) _updateCheckTimer.Change(600000, System.Threading.Timeout.Infinite);
                        else _updateCheckTimer.Change(OnlineUpdateCheckDelay, System.Threading.Timeout.Infinite);
                    }
                }
            }
        }
        /// <summary>
        /// Compares two files by MD5 digest: each stream is hashed in full, and the loop stops at
        /// the first differing byte of the two 16-byte hashes. The result is true only when i
        /// reached hash1.Length, meaning no byte differed. A missing file makes the FileStream
        /// constructor throw FileNotFoundException.
        /// </summary>
        public bool FileEquals(string file1, string file2)
        {
            using (var fs1 = new FileStream(file1, System.IO.FileMode.Open, System.IO.FileAccess.Read))
            using (var fs2 = new FileStream(file2, System.IO.FileMode.Open, System.IO.FileAccess.Read))
            {
                byte[] hash1, hash2;
                using (MD5CryptoServiceProvider md5_1 = new MD5CryptoServiceProvider())
                {
                    md5_1.ComputeHash(fs1);
                    hash1 = md5_1.Hash;
                }
                using (MD5CryptoServiceProvider md5_2 = new MD5CryptoServiceProvider())
                {
                    md5_2.ComputeHash(fs2);
                    hash2 = md5_2.Hash;
                }
                int i = 0;
                for (i = 0; i < hash1.Length; i++)
                    if (hash1[i] != hash2[i])
                        break;
                return i == hash1.Length;
            }
        }
        /// <summary>
        /// Stops the timer first so that a slow CheckForUpdates cannot overlap another tick.
        /// </summary>
        private void CheckTimerCallback(object obj)
        {
            this._updateCheckTimer.Change(-1, -1);
            CheckForUpdates();
            // When no call is in flight at this point, either because nothing was due or because
            // every call has already finished, the timer is re-armed here with at least 600,000
            // ms; otherwise the setter re-arms it when the last call ends.
            if (!LekerdezesFolyamatban)
                this._updateCheckTimer.Change(Math.Max(OnlineUpdateCheckDelay, 600000), System.Threading.Timeout.Infinite);
        }

        /// <summary>
        /// Raising the count before BeginInvoke makes LekerdezesFolyamatban true before the worker
        /// thread can run and decrement it again.
        /// </summary>
        private void IncrementAktivServiceHivasok()
        {
            lock (this)
            {
                _aktivServiceHivasok++;
                this.LekerdezesFolyamatban = _aktivServiceHivasok > 0;
            }
        }

        /// <summary>
        /// Called from the finally block of every Begin* service method, so each increment is
        /// matched even when the call fails; reaching zero re-arms the timer through the setter.
        /// </summary>
        private void DecrementAktivServiceHivasok()
        {
            lock (this)
            {
                _aktivServiceHivasok--;
                this.LekerdezesFolyamatban = _aktivServiceHivasok > 0;
            }
        }

        public event EventHandler LekerdezesFolyamatbanChanged;

        private void OnLekerdezesFolyamatbanChanged()
        {
            if (this.LekerdezesFolyamatbanChanged != null)
            {
                this.LekerdezesFolyamatbanChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Chooses the installer to run from the updates folder. Each "cimiratkitolto*.exe" is read
        /// for its ProductVersion, and the highest one above the running version is kept; every
        /// other matching file, including older and equal versions, is deleted, so a call changes
        /// the folder and _latestVersion. The chosen file is returned only if its FileVersion
        /// starts with a year.month.day that is not in the future. A missing folder is created and
        /// null returned.
        /// </summary>
        private string GetUpdateToInstall()
        {
            FileInfo update2install = null;
            // Starts from the running version, so only newer installers can win; this is also the
            // value left in _latestVersion when nothing newer is found.
            _latestVersion = Application.Current.Verzio.Trim();

            var updateDir = new DirectoryInfo(UpdateKonyvtarPath);
            if ((updateDir != null) && (updateDir.Exists))
            {

                // On Windows the file name pattern matches without regard to case.
                var files = updateDir.GetFiles("cimiratkitolto*.exe");
                foreach (var u in files)
                {
                    var vs = System.Diagnostics.FileVersionInfo.GetVersionInfo(u.FullName);
                    // GetFileVersionNumValue throws for a ProductVersion with fewer than four
                    // numeric parts, and that exception leaves this method.
                    if (GetFileVersionNumValue(vs.ProductVersion.Trim()) > GetFileVersionNumValue(_latestVersion))
                    {
                        _latestVersion = vs.ProductVersion.Trim();
                        update2install = u;
                    }
                }
                // A failed deletion, such as a file in use, is only logged; the file stays and
                // takes part in the next scan.
                foreach (var u in files)
                {
                    if ((update2install == null) || (u != update2install))
                    {
                        try
                        {
                            u.Delete();
                        }
                        catch (Exception e)
                        {
                            Logolas.Instance.Error(String.Format("Friss verzió kereséses - Nem sikerült a(z) {0} fájl törlése!", u.Name), e);
                        }
                    }
                }
            }
            else
            {
                Directory.CreateDirectory(UpdateKonyvtarPath);
                return null;
            }

            // From here on the chosen installer stays on disk even when null is returned.
            if (update2install == null) return null;
            var vsix = FileVersionInfo.GetVersionInfo(update2install.FullName);
            // The first three FileVersion parts are read as year, month and day; fewer than three
            // parts or a part that is not a number returns null, while a month or day out of range
            // makes the DateTime constructor throw.
            string[] vsParts = vsix.FileVersion.Split('.');
            int year, month, day;
            if (vsParts.Length < 3) return null;
            if (!int.TryParse(vsParts[0].Trim(), out year)) return null;
            if (!int.TryParse(vsParts[1].Trim(), out month)) return null;
            if (!int.TryParse(vsParts[2].Trim(), out day)) return null;


            // An installer stamped with a day later than today is held back until that day.
            DateTime vesrionTimeStamp = new DateTime(year, month, day);
            if (vesrionTimeStamp > DateTime.Now)
                return null;


            return update2install.FullName;
        }

        /// <summary>
        /// True when GetUpdateToInstall finds an installer; has the same side effects of deleting
        /// superseded files and setting _latestVersion.
        /// </summary>
        public bool HasDownloadedUpdate()
        {
            return GetUpdateToInstall() != null;
        }

        /// <summary>
        /// Compares the given version with the running one through GetFileVersionNumValue; if
        /// either fails to parse, the error is logged and the result is true.
        /// </summary>
        public bool IsGreaterThanCurrentVersion(string version)
        {
            try
            {
                string applicationVersion = Application.Current.Verzio.Trim();
                if (GetFileVersionNumValue(version) > GetFileVersionNumValue(applicationVersion))
                {
                    return true;
                }
                return false;
            }
            catch (Exception e)
            {
                Logolas.Instance.Error(e);
            }
            return true;
        }

        private long GetFileVersionNumValue(string version)
        {
            string[] vParts = version.Split('.');
            int year, month, day;
            int build = 0;
            if (vParts.Length < 4 || !int.TryParse(vParts[0], out year) ||
                !int.TryParse(vParts[1], out month) || !int.TryParse(vParts[2], out day) ||
                !int.TryParse(vParts[3], out build))
            {
                throw new ApplicationException("Hibás szoftver verzió!");
            }
            return (1000000 * year) + (10000 * month) + (100 * day) + build;
        }

        /// <summary>
        /// Checks whether the current Windows identity is in the built-in Administrators role; any
        /// exception is treated as not being an administrator.
        /// </summary>
        public static bool IsUserAdministrator()
        {
            try
            {
                WindowsIdentity identity = WindowsIdentity.GetCurrent();
                WindowsPrincipal principal = new WindowsPrincipal(identity);
                return principal.IsInRole(WindowsBuiltInRole.Administrator);
            }
            catch (UnauthorizedAccessException)
            {
                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Installs the newest downloaded program version. Preconditions are checked in this order:
        /// local install, administrator rights, the update lock, and no other logged-in users, each
        /// with its own exception. On success the lock stays held and is passed to StartUpdate; on
        /// any exception after the lock object exists, it is released if held and the exception
        /// rethrown.
        /// </summary>
        public void UpdateSoftware()
        {
            if (!IsHost)
            {
                throw new NotHostMachineException();
            }

            if (!IsUserAdministrator())
            {
                throw new NotAdministratorException();
            }
            // Declared outside the try so the catch block can release it.
            ILock aquiredlock = null;
            try
            {
                // A failed acquire is reported as UserLoggedInException, the same type used when
                // other users are logged in.
                aquiredlock = LockManager.createUpdateLock();
                if (!aquiredlock.aquire())
                {
                    throw new UserLoggedInException();
                }

                if (this.HasLoggedInUsersAnywhere())
                    throw new UserLoggedInException();

                // GetUpdateToInstall also deletes superseded installers here. A null result,
                // meaning nothing newer or a build dated in the future, ends in
                // NothingToUpdateException, which the catch below also passes on after releasing
                // the lock.
                string file2Install = this.GetUpdateToInstall();
                if (!String.IsNullOrEmpty(file2Install))
                {
                    try
                    {
                        this.StartUpdate(file2Install, aquiredlock);
                    }
                    catch (Exception ex)
                    {
                        Logolas.Instance.Error($"Sikertelen telepítési kísérlet! Telepítőfájl elérési út: {file2Install}", ex);
                        // Errors from starting the installer, such as a declined elevation prompt,
                        // are logged with the installer path and wrapped.
                        throw new UnableToUpdateException(ex);
                    }
                }
                else throw new NothingToUpdateException();
            }
            catch
            {
                if (aquiredlock != null && aquiredlock.isLocked())
                {
                    aquiredlock.release();
                }
                // A bare throw keeps the original exception and its stack trace.
                throw;
            }
        }


        public event EventHandler GlobalUpdateStarted;

        private void OnGlobalUpdateStarted()
        {
            if (this.GlobalUpdateStarted != null)
            {
                this.GlobalUpdateStarted(this, EventArgs.Empty);
            }
        }

        public event EventHandler GlobalUpdateFinished;

        private void OnGlobalUpdateFinished()
        {
            if (this.GlobalUpdateFinished != null)
            {
                this.GlobalUpdateFinished(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Runs the global data load on the calling thread, between the started and finished
        /// events.
        /// </summary>
        public void UpdateGlobalData()
        {
            this.OnGlobalUpdateStarted();
            this.BeginUpdateGlobalData();
            this.OnGlobalUpdateFinished();
        }

        /// <summary>
        /// Runs the same load on a thread-pool thread through delegate BeginInvoke, a .NET
        /// Framework feature; GlobalUpdateFinished is then raised from UpdateGlobalDataCallback on
        /// that pool thread, not on the caller's thread.
        /// </summary>
        public void UpdateGlobalDataAsync()
        {
            this.OnGlobalUpdateStarted();
            Action updateGlobalDataAction = this.BeginUpdateGlobalData;
            updateGlobalDataAction.BeginInvoke(this.UpdateGlobalDataCallback, null);
        }

        /// <summary>
        /// Loads each known global data file from GlobalKonyvtarPath through UgyfelFajlManager
        /// without a key, and deletes a file once the manager answers TOROLHETO. Files whose names
        /// are not in torzsFileok are left alone. The loop shares one try, so an exception from one
        /// file stops the remaining files; errors are logged rather than thrown, so the finished
        /// event still fires.
        /// </summary>
        private void BeginUpdateGlobalData()
        {
            try
            {
                this.VoltAdatBetoltes = false;

                var dirInfo = new DirectoryInfo(GlobalKonyvtarPath);
                // A folder that cannot be created ends the run after logging.
                if (!dirInfo.Exists)
                {
                    try
                    {
                        dirInfo.Create();
                    }
                    catch (Exception ex)
                    {
                        Logolas.Instance.Error("Nem sikerült a globális törzsadat könyvtár létrehozása!", ex);
                        return;
                    }
                }

                // Contains compares names exactly, including case, so a file whose name differs
                // only in case is skipped.
                string[] torzsFileok = { "Cimadatok.xml", "Iranyitoszamok.xml", "Jellegek.xml", "Korzetszamok.xml", "Kozteruletek.xml", "Idoablakok.xml", "Hulladekok.xml", "Valutak.xml", "Valasztasok.xml", "Orszagok.xml" };

                foreach (var f in dirInfo.GetFiles())
                {
                    if (torzsFileok.Contains(f.Name))
                    {
                        Logolas.Instance.InfoFormat("Globális törzsadat betöltése: {0}", f.Name);
                        // The settings are read again for each file; missing keys convert to false
                        // and 0.
                        bool onLine = Convert.ToBoolean(ConfigurationManager.AppSettings["OnLineMode"]);
                        int elteresNapokonBelul = Convert.ToInt32(ConfigurationManager.AppSettings["RagszamBetoltMaxElteresNap"]);
                        int offlinejat = Convert.ToInt32(ConfigurationManager.AppSettings["RagszamBetoltOfflineMaxElteresNap"]);

                        var ufm = new UgyfelFajlManager();
                        var res = ufm.UgyfelFajlBetoltes(f.FullName, null, onLine, elteresNapokonBelul, offlinejat);
                        // Any other result leaves the file in place for a later run.
                        if (res == UgyfelFajlManager.Teendo.TOROLHETO)
                        {
                            this.VoltAdatBetoltes = true;
                            f.Delete();
                        }
                        Logolas.Instance.InfoFormat("Globális törzsadat betöltése lezárult: {0}", f.Name);
                    }
                }
            }
            catch (Exception e)
            {
                Logolas.Instance.Error("Váratlan hiba történt a globális törzsek betöltése közben!", e);
            }
        }

        /// <summary>
        /// Runs on the pool thread after BeginUpdateGlobalData has returned.
        /// </summary>
        private void UpdateGlobalDataCallback(IAsyncResult r)
        {
            this.OnGlobalUpdateFinished();
        }

        public event EventHandler LocalUpdateStarted;

        private void OnLocalUpdateStarted()
        {
            if (this.LocalUpdateStarted != null)
            {
                this.LocalUpdateStarted(this, EventArgs.Empty);
            }
        }

        public event EventHandler LocalUpdateFinished;

        private void OnLocalUpdateFinished()
        {
            if (this.LocalUpdateFinished != null)
            {
                this.LocalUpdateFinished(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Starts loading the files of FelhasznaloEntity.AktualisFelhasznalo on a thread-pool
        /// thread; LocalUpdateFinished is raised from that pool thread when the load ends.
        /// </summary>
        public void UpdateLocalData()
        {
            this.OnLocalUpdateStarted();
            Action updateGlobalDataAction = this.BeginUpdateLocalData;
            updateGlobalDataAction.BeginInvoke(this.UpdateLocalDataCallback, null);
        }

        /// <summary>
        /// Loads the downloaded files found in the TorzsKonyvtarPath of
        /// FelhasznaloEntity.AktualisFelhasznalo. A file may have a companion key file whose text
        /// is passed to UgyfelFajlManager, and on TOROLHETO both files are deleted. Each file has
        /// its own try, so a failing file is logged and the rest are still processed.
        /// </summary>
        private void BeginUpdateLocalData()
        {
            try
            {
                this.VoltAdatBetoltes = false;

                var dirInfo = new DirectoryInfo(FelhasznaloEntity.AktualisFelhasznalo.TorzsKonyvtarPath);
                if (!dirInfo.Exists)
                {
                    try
                    {
                        dirInfo.Create();
                    }
                    catch (Exception ex)
                    {
                        Logolas.Instance.Error("Nem sikerült a felhasználó törzsadat könyvtárának létrehozása!", ex);
                        return;
                    }
                }

                // Matches names that contain "CIK_<Azonosito>_<AktivaciosKod>_" and end in
                // ".ugyfelfajl"; the leading '*' also accepts a prefix before "CIK_".
                var fileok = dirInfo.GetFiles(String.Format("*CIK_{0}_{1}_*.ugyfelfajl",
                                    FelhasznaloEntity.AktualisFelhasznalo.Azonosito,
                                    FelhasznaloEntity.AktualisFelhasznalo.AktivaciosKod));
                if (fileok.Length > 0)
                {
                    foreach (var f in fileok)
                    {
                        var fn = Path.GetFileName(f.FullName);
                        // The key file name is the full data file name plus ".ckk", e.g.
                        // "CIK_7_AB_1.ugyfelfajl" → "CIK_7_AB_1.ugyfelfajl.ckk", the same name
                        // UpdateTorzsCallback builds from the download URL.
                        string kulcsfajlNev = string.Format("{0}\\{1}.ckk", f.DirectoryName, fn);
                        if (!File.Exists(kulcsfajlNev))
                        {
                            kulcsfajlNev = null;
                        }

                        Logolas.Instance.InfoFormat("Ügyfél fájl betöltése: {0} / {1}", f.Name, kulcsfajlNev);
                        var ufm = new UgyfelFajlManager();
                        try
                        {
                            // Files with no key file are loaded with a null key.
                            string kulcstartalom = kulcsfajlNev == null ? null : Sickratizer.Instance.LoadFromFile(kulcsfajlNev);

                            bool onLine = Convert.ToBoolean(ConfigurationManager.AppSettings["OnLineMode"]);
                            int elteresNapokonBelul = Convert.ToInt32(ConfigurationManager.AppSettings["RagszamBetoltMaxElteresNap"]);
                            int offlinejat = Convert.ToInt32(ConfigurationManager.AppSettings["RagszamBetoltOfflineMaxElteresNap"]);

                            var eredm = ufm.UgyfelFajlBetoltes(f.FullName, kulcstartalom, onLine, elteresNapokonBelul, offlinejat);
                            // Deleting the key file together with the data file stops a later
                            // download with the same name from finding the old key.
                            if (UgyfelFajlManager.Teendo.TOROLHETO == eredm)
                            {
                                this.VoltAdatBetoltes = true;

                                f.Delete();
                                if (kulcsfajlNev != null)
                                {
                                    File.Delete(kulcsfajlNev);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            Logolas.Instance.Error("Váratlan hiba történt az ügyfél fájl betöltése közben!", ex);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Váratlan hiba történt a lokális törzsadatok frissítése közben!", ex);
            }
        }
        /// <summary>
        /// Raised on the pool thread after BeginUpdateLocalData returns; shared by UpdateLocalData
        /// and the chained run of UpdateGlobalAndLocal.
        /// </summary>
        private void UpdateLocalDataCallback(IAsyncResult ar)
        {
            this.OnLocalUpdateFinished();
        }

        /// <summary>
        /// Runs the global load and then the local load on pool threads, one after the other; the
        /// events come in the order GlobalUpdateStarted, GlobalUpdateFinished, LocalUpdateStarted,
        /// LocalUpdateFinished. Because each load resets VoltAdatBetoltes, afterwards it reports
        /// only the local load.
        /// </summary>
        public void UpdateGlobalAndLocal()
        {
            this.OnGlobalUpdateStarted();
            Action updateGlobalAndLocalDataAction = this.BeginUpdateGlobalData;
            updateGlobalAndLocalDataAction.BeginInvoke(this.UpdateGlobalAndLocalFirstCallback, null);
        }

        /// <summary>
        /// Starts the local load only after the global load has returned, so in this chain the two
        /// never run at the same time.
        /// </summary>
        private void UpdateGlobalAndLocalFirstCallback(IAsyncResult ar)
        {
            this.OnGlobalUpdateFinished();
            this.OnLocalUpdateStarted();
            Action updateLocalDataAction = this.BeginUpdateLocalData;
            updateLocalDataAction.BeginInvoke(this.UpdateLocalDataCallback, null);
        }

        /// <summary>
        /// Asks SessionManager whether another user is logged in; UpdateSoftware treats a true
        /// answer as a reason not to install.
        /// </summary>
        private bool HasLoggedInUsersAnywhere()
        {
            return SessionManager.Instance.VanMasBejelentkezettFelhasznalo();
        }

        /// <summary>
        /// Launches SetupHelper.exe from the install folder with the "runas" verb, which makes the
        /// shell ask Windows for elevation. The arguments are the number 3, the installer path,
        /// _installPath, the installer path again, and the language code, e.g. 3
        /// "&lt;updates&gt;\x.exe" "&lt;install path&gt;" "&lt;updates&gt;\x.exe" hu. A declined
        /// elevation prompt makes Process.Start throw, and UpdateSoftware wraps that exception.
        /// </summary>
        private void StartUpdate(string path, ILock updateLock)
        {
            ProcessStartInfo shellStartInfo = new ProcessStartInfo(Path.Combine(Infrastructure.ApplicationInstallPath, "SetupHelper.exe"),
                String.Format("{0} \"{1}\" \"{2}\" \"{3}\" {4}", 3, path, _installPath, path, _lang))
            {
                Verb = "runas"
            };
            Process.Start(shellStartInfo);
        }

        #endregion  // Online update

        /// <summary>
        /// Rebuilds _lastDownloads from the settings: LocalTorzs from the local database and every
        /// other listed type from the global database. A missing setting yields a fixed early
        /// default date, so a type never checked counts as overdue. The dictionary is replaced
        /// whole, so a time kept only in memory, for a type that has no settings key, is dropped by
        /// the next call.
        /// </summary>
        private void LekerdezesIdopontokFelolvasasa()
        {
            var alapertelmezettDatum = new DateTime(2013, 1, 1);
            lock (_lekerdezesIdpopontLock)
            {
                _lastDownloads = new Dictionary<DownloadType, DateTime>();
                using (var uowLoc = new UnitOfWorkLocalDb())
                {
                    _lastDownloads.Add(DownloadType.LocalTorzs, uowLoc.Beallitasok.GetErtek("DL_TORZS", alapertelmezettDatum));
                }
                using (var uowGlb = new UnitOfWorkGlobalDb())
                {
                    var beallitasok = uowGlb.Beallitasok;
                    _lastDownloads.Add(DownloadType.GlobalCimadatok, beallitasok.GetErtek("DL_GLOBAL_CIM", alapertelmezettDatum));
                    _lastDownloads.Add(DownloadType.GlobalIranyitoszamok, beallitasok.GetErtek("DL_GLOBAL_IRSZ", alapertelmezettDatum));
                    _lastDownloads.Add(DownloadType.GlobalJellegek, beallitasok.GetErtek("DL_GLOBAL_JELLEG", alapertelmezettDatum));
                    _lastDownloads.Add(DownloadType.GlobalKozteruletek, beallitasok.GetErtek("DL_GLOBAL_KOZT", alapertelmezettDatum));
                    _lastDownloads.Add(DownloadType.GlobalKorzetszamok, beallitasok.GetErtek("DL_GLOBAL_KORZSZ", alapertelmezettDatum));
                    _lastDownloads.Add(DownloadType.SoftwareUpdate, beallitasok.GetErtek("DL_SOFT", alapertelmezettDatum));
                    _lastDownloads.Add(DownloadType.GlobalIdoablakok, beallitasok.GetErtek("DL_GLOBAL_IDOABL", alapertelmezettDatum));
                    _lastDownloads.Add(DownloadType.GlobalHulladekok, beallitasok.GetErtek("DL_GLOBAL_HULLADEK", alapertelmezettDatum));
                    _lastDownloads.Add(DownloadType.GlobalOrszagok, beallitasok.GetErtek("DL_GLOBAL_ORSZAGOK", alapertelmezettDatum));
                    _lastDownloads.Add(DownloadType.GlobalValutak, beallitasok.GetErtek("DL_GLOBAL_VALUTAK", alapertelmezettDatum));
                    _lastDownloads.Add(DownloadType.GlobalValasztasok, beallitasok.GetErtek("DL_GLOBAL_VALASZTASOK", alapertelmezettDatum));
                }
            }
        }

        /// <summary>
        /// Records the current time for the given type, passing a null unit of work.
        /// </summary>
        public void LekerdezesIdopontRogzites(DownloadType letoltes)
        {
            LekerdezesIdopontRogzites(letoltes, DateTime.Now, null);
        }

        /// <summary>
        /// Records lekerdezesDatuma for one type in memory and in its settings row, as an
        /// invariant-culture string. LocalTorzs goes to the local database and the types listed in
        /// the switch go to the global one; any other type is kept only in memory. iuow is passed
        /// to the unit-of-work constructor.
        /// </summary>
        public void LekerdezesIdopontRogzites(DownloadType letoltes, DateTime lekerdezesDatuma, IUnitOfWork iuow)
        {
            lock (_lekerdezesIdpopontLock)
            {
                // Needed when this runs before LekerdezesIdopontokFelolvasasa has ever filled the
                // dictionary.
                if (_lastDownloads == null) _lastDownloads = new Dictionary<DownloadType, DateTime>();
                // Full is expanded into the listed types, and each is recorded at the current time
                // through the single-argument overload. That overload takes the same lock again on
                // the same thread, which Monitor allows. Types not in the array keep their
                // previous time.
                if (DownloadType.Full == letoltes)
                {
                    Array.ForEach(new DownloadType[] { DownloadType.LocalTorzs, DownloadType.GlobalCimadatok, DownloadType.GlobalIranyitoszamok, DownloadType.GlobalJellegek, DownloadType.GlobalKozteruletek, DownloadType.GlobalKorzetszamok, DownloadType.GlobalIdoablakok, DownloadType.GlobalIdoablakok }, LekerdezesIdopontRogzites);
                }
                else
                {
                    DateTime dateToRecord = lekerdezesDatuma;
                    // The indexer adds or overwrites, so a type that is not yet in the dictionary
                    // is accepted.
                    _lastDownloads[letoltes] = dateToRecord;
                    if (DownloadType.LocalTorzs == letoltes)
                    {
                        using (var uowLoc = new UnitOfWorkLocalDb(iuow))
                        {
                            // InvariantCulture keeps the stored text the same whatever the
                            // machine's regional settings are.
                            uowLoc.Beallitasok.InsertOrUpdate("DL_TORZS", dateToRecord.ToString(CultureInfo.InvariantCulture));
                            uowLoc.Commit();
                        }
                    }
                    else
                    {
                        using (var uowGlb = new UnitOfWorkGlobalDb(iuow))
                        {
                            string beallitasKulcsnev = null;
                            switch (letoltes)
                            {
                                case DownloadType.GlobalCimadatok:
                                    beallitasKulcsnev = "DL_GLOBAL_CIM";
                                    break;
                                case DownloadType.GlobalIranyitoszamok:
                                    beallitasKulcsnev = "DL_GLOBAL_IRSZ";
                                    break;
                                case DownloadType.GlobalJellegek:
                                    beallitasKulcsnev = "DL_GLOBAL_JELLEG";
                                    break;
                                case DownloadType.GlobalKozteruletek:
                                    beallitasKulcsnev = "DL_GLOBAL_KOZT";
                                    break;
                                case DownloadType.GlobalKorzetszamok:
                                    beallitasKulcsnev = "DL_GLOBAL_KORZSZ";
                                    break;
                                case DownloadType.SoftwareUpdate:
                                    beallitasKulcsnev = "DL_SOFT";
                                    break;
                                case DownloadType.GlobalIdoablakok:
                                    beallitasKulcsnev = "DL_GLOBAL_IDOABL";
                                    break;
                                case DownloadType.GlobalHulladekok:
                                    beallitasKulcsnev = "DL_GLOBAL_HULLADEK";
                                    break;
                                case DownloadType.GlobalOrszagok:
                                    beallitasKulcsnev = "DL_GLOBAL_ORSZAGOK";
                                    break;
                                case DownloadType.GlobalValutak:
                                    beallitasKulcsnev = "DL_GLOBAL_VALUTAK";
                                    break;
                                case DownloadType.GlobalValasztasok:
                                    beallitasKulcsnev = "DL_GLOBAL_VALASZTASOK";
                                    break;
                            }
                            // A type with no case above leaves the key null, so nothing is written
                            // to the global settings.
                            if (beallitasKulcsnev != null)
                            {
                                uowGlb.Beallitasok.InsertOrUpdate(beallitasKulcsnev, dateToRecord.ToString(CultureInfo.InvariantCulture));
                                uowGlb.Commit();
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Raised when a non-LocalTorzs download completes, i.e. global data or a software
        /// installer.
        /// </summary>
        public event EventHandler NeedTorzsUpdate;

        private void OnNeedTorzsUpdate()
        {
            if (NeedTorzsUpdate != null)
            {
                NeedTorzsUpdate(this, EventArgs.Empty);
            }
        }


        #region Ell rz sek

        /// <summary>
        /// Regular check: the cutoff is midnight today.
        /// </summary>
        public void CheckForUpdates()
        {
            CheckForUpdates(false);
        }

        /// <summary>
        /// Starts a service check on a pool thread for each download type that has no running
        /// DownloadManager task and whose last time is before the cutoff. Without force the cutoff
        /// is midnight today, so a type recorded at any time today is skipped; with force it is
        /// now, so any type recorded before this call is checked again. The LocalTorzs, global and
        /// software checks then run concurrently, each ending in its own callback.
        /// </summary>
        public void CheckForUpdates(bool force)
        {
            // Refreshing from the settings first makes the decision use the stored times.
            LekerdezesIdopontokFelolvasasa();
            DateTime hatarIdopont = force ? DateTime.Now : DateTime.Now.Date;
            var downloadManager = DownloadManager.Instance;

            // The delegate is passed as the async state so that the callback can call EndInvoke on
            // it.
            if (!downloadManager.HasTask(DownloadType.LocalTorzs) && _lastDownloads[DownloadType.LocalTorzs] < hatarIdopont)
            {
                Func<UpdateRequestResponse> check = BeginCheckForLocalTorzsUpdates;
                IncrementAktivServiceHivasok();
                check.BeginInvoke(CheckForLocalTorzsUpdatesCallback, check);
            }

            // This order only sets the order in which the checks are started.
            var globalTorzsTipusok = new GlobalTorzsTipusEnum[]
            {
                GlobalTorzsTipusEnum.cimadatok,
                GlobalTorzsTipusEnum.iranyitoszamok,
                GlobalTorzsTipusEnum.jellegek,
                GlobalTorzsTipusEnum.kozteruletek,
                GlobalTorzsTipusEnum.korzetszamok,
                GlobalTorzsTipusEnum.idoablak,
                GlobalTorzsTipusEnum.hulladek,
                GlobalTorzsTipusEnum.orszag,
                GlobalTorzsTipusEnum.valuta,
                GlobalTorzsTipusEnum.valasztas
            };
            foreach (var tipus in globalTorzsTipusok)
            {
                // Converts the type to the DownloadType used as the dictionary key and for the
                // task test.
                DownloadType dtype = toDownloadType(tipus);
                if (!downloadManager.HasTask(dtype) && _lastDownloads[dtype] < hatarIdopont)
                {
                    GlobalBeginUpdateDelegate check = BeginCheckForGlobalTorzsUpdates;
                    IncrementAktivServiceHivasok();
                    // The pair gives the callback both the delegate for EndInvoke and the data
                    // type, which it needs to tell the concurrent global checks apart.
                    check.BeginInvoke(tipus, CheckForGlobalTorzsUpdatesCallback, new DelegateGlobalTipusPair() { Del = check, Tipus = tipus });
                }
            }

            if (!downloadManager.HasTask(DownloadType.SoftwareUpdate) && _lastDownloads[DownloadType.SoftwareUpdate] < hatarIdopont)
            {
                BeginUpdateDelegate check = BeginCheckForSoftwareUpdates;
                IncrementAktivServiceHivasok();
                check.BeginInvoke(CheckForSoftwareUpdatesCallback, check);
            }
        }

        /// <summary>
        /// Builds a flag value in iRagszamKategoria: 1 when category 1 needs an update, plus 2 when
        /// category 2 does, so 0 to 3, with 3 meaning both. It then returns false whenever the
        /// TorzsKonyvtarPath folder still holds a matching "CIK_..." file, and otherwise true when
        /// either category needs an update, asking the repository again for that.
        /// </summary>
        private bool CheckNeedUpdateRagszam(ref int iRagszamKategoria)
        {
            using (var iuow = new UnitOfWorkLocalDb())
            {
                var xoRagszamRepository = iuow.Ragszamok;
                iRagszamKategoria = 0;
                if (xoRagszamRepository.CheckNeedUpdateRagszam(GlobalConfigParameters.RagszamTartomanyLekerdezesLimitSzazalek, 1))
                {
                    iRagszamKategoria = iRagszamKategoria + 1;
                }
                if (xoRagszamRepository.CheckNeedUpdateRagszam(GlobalConfigParameters.RagszamTartomanyLekerdezesLimitSzazalek, 2))
                {
                    iRagszamKategoria = iRagszamKategoria + 2;
                }

                var torzsDir = new DirectoryInfo(FelhasznaloEntity.AktualisFelhasznalo.TorzsKonyvtarPath);
                if (torzsDir.Exists)
                {
                    var fileok = torzsDir.GetFiles(String.Format("CIK_{0}_{1}_*.ugyfelfajl",
                                       FelhasznaloEntity.AktualisFelhasznalo.Azonosito,
                                       FelhasznaloEntity.AktualisFelhasznalo.AktivaciosKod));
                    if (fileok.Any())
                        return false;

                }
                return (xoRagszamRepository.CheckNeedUpdateRagszam(GlobalConfigParameters.RagszamTartomanyLekerdezesLimitSzazalek, 1) || xoRagszamRepository.CheckNeedUpdateRagszam(GlobalConfigParameters.RagszamTartomanyLekerdezesLimitSzazalek, 2));
            }
        }
        /// <summary>
        /// Signature shared by the parameterless software check and software download calls.
        /// </summary>
        private delegate UpdateRequestResponse BeginUpdateDelegate();

        /// <summary>
        /// Async state for the LocalTorzs download call: the delegate for EndInvoke plus a key,
        /// which is always "" where this class is created.
        /// </summary>
        private class FuncKeyPair
        {
            public Func<string, UpdateRequestResponse> Func { get; set; }
            public string Key { get; set; }
        }

        /// <summary>
        /// Asks the service whether the LocalTorzs data needs an update, sending its last recorded
        /// time. A successful call resets the failure counter; after a failure the answer is
        /// DoNothing once _tryCountCheckForLocalUpdate reaches the limit, otherwise TryLater. With
        /// the limit at 3, the first two consecutive failures give TryLater, and the third and
        /// every later one give DoNothing until a call succeeds, because only a success resets the
        /// counter.
        /// </summary>
        private UpdateRequestResponse BeginCheckForLocalTorzsUpdates()
        {
            var client = CikUpdaterServiceBroker.GetClient();

            var request = new UpdateRequestTorzs();
            request.DesktopId = DesktopIdManager.GetDesktopId();
            request.SAPVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;
            request.AktualisVerzio = Application.Current.Verzio;
            request.AktivaciosKod = FelhasznaloEntity.AktualisFelhasznalo.AktivaciosKod;
            request.UtolsoFrissitesDatuma = this._lastDownloads[DownloadType.LocalTorzs];
            request.UtolsoFrissitesDatumaSpecified = true;

            try
            {
                // ServicePointManager is process-wide: this turns off the "Expect: 100-continue"
                // handshake for every later HTTP request in the process, not just for this client.
                System.Net.ServicePointManager.Expect100Continue = false;
                Logolas.Instance.Info("Törzsadat frissítések lekérdezése indul");
                // Incremented before the call, so a call that throws is still counted.
                this._tryCountCheckForLocalUpdate += 1;
                var wrapper = new shallUpdateTorzs();
                wrapper.xoRequest = request;
                shallUpdateTorzsResponse wrapperResponse;
                client.shallUpdateTorzs(CikUpdaterServiceBroker.GetRequestHeader(), wrapper, out wrapperResponse);
                var response = wrapperResponse?.shallUpdateTorzsResult;
                this._tryCountCheckForLocalUpdate = 0;
                Logolas.Instance.InfoFormat("Törzs frissítések ellenőrzése: {0}", response.ResponseType);
                return response;
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Sikertelen szolgáltatás hívás (törzs frissítések ellenőrzése)!", ex);
                if ((this._maxOnlineUpdateCheckTryCount > 0) && (this._tryCountCheckForLocalUpdate >= this._maxOnlineUpdateCheckTryCount))
                {
                    return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.DoNothing };
                }
                return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.TryLater };
            }
            finally
            {
                this.DecrementAktivServiceHivasok();
            }
        }

        /// <summary>
        /// Runs on the pool thread when the check ends. DoNothing records the time, so a regular
        /// check skips LocalTorzs for the rest of the day; YesPlease chains BeginUpdateTorzs;
        /// TryLater records nothing, so the next timer cycle asks again.
        /// </summary>
        private void CheckForLocalTorzsUpdatesCallback(IAsyncResult ar)
        {
            // The delegate arrives as async state; its EndInvoke returns the result of
            // BeginCheckForLocalTorzsUpdates.
            var updateFreq = ar.AsyncState as Func<UpdateRequestResponse>;

            var response = updateFreq.EndInvoke(ar);

            switch (response.ResponseType)
            {
                case ResponseTypeEnum.DoNothing:
                    this.LekerdezesIdopontRogzites(DownloadType.LocalTorzs);
                    break;

                case ResponseTypeEnum.YesPlease:
                    Func<string, UpdateRequestResponse> update = BeginUpdateTorzs;
                    IncrementAktivServiceHivasok();
                    // The actual key is fetched later, in UpdateTorzsCallback, from a separate
                    // service call.
                    var key = "";
                    update.BeginInvoke(key, UpdateTorzsCallback,
                         new FuncKeyPair() { Func = update, Key = key });
                    break;
                case ResponseTypeEnum.TryLater:
                    break;
                default:
                    break;

            }
        }

        /// <summary>
        /// Asks the service for the LocalTorzs download, with the same request fields and the same
        /// failure rule as the check but a counter of its own.
        /// </summary>
        private UpdateRequestResponse BeginUpdateTorzs(string key)
        {
            var client = CikUpdaterServiceBroker.GetClient();

            var request = new UpdateRequestTorzs();
            request.DesktopId = DesktopIdManager.GetDesktopId();
            request.SAPVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;
            request.UtolsoFrissitesDatuma = this._lastDownloads[DownloadType.LocalTorzs];
            request.UtolsoFrissitesDatumaSpecified = true;
            request.AktualisVerzio = Application.Current.Verzio;
            request.AktivaciosKod = FelhasznaloEntity.AktualisFelhasznalo.AktivaciosKod;


            try
            {
                Logolas.Instance.Info("Törzs frissítése indul");
                this._tryCountLocalUpdate += 1;
                var wrapper = new UpdateTorzs();
                wrapper.xoRequest = request;
                UpdateTorzsResponse wrapperResponse;
                client.UpdateTorzs(CikUpdaterServiceBroker.GetRequestHeader(), wrapper, out wrapperResponse);
                var response = wrapperResponse?.UpdateTorzsResult;
                this._tryCountLocalUpdate = 0;
                Logolas.Instance.InfoFormat("Törzs frissítése: {0} ({1})", response.ResponseType, response.URL);
                return response;
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Sikertelen szolgáltatás hívás (törzs frissítése)!", ex);
                if ((this._maxOnlineUpdateCheckTryCount > 0) && (this._tryCountLocalUpdate >= this._maxOnlineUpdateCheckTryCount))
                {
                    return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.DoNothing };
                }
                return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.TryLater };
            }
            finally
            {
                this.DecrementAktivServiceHivasok();
            }
        }

        /// <summary>
        /// Handles the download answer. YesPlease needs another service call, a generic request of
        /// type 1 carrying response.TaskId, whose answer of type 1 holds the key. The key is
        /// written to a ".ckk" file in TorzsKonyvtarPath named after the last segment of the URL
        /// path, and the download task is created only if that write succeeds. Failures are only
        /// logged and start no download, so no time is recorded and the next cycle tries again.
        /// </summary>
        private void UpdateTorzsCallback(IAsyncResult ar)
        {
            var dele = (ar.AsyncState as FuncKeyPair).Func;
            var key = "";
            var response = dele.EndInvoke(ar);
            switch (response.ResponseType)
            {
                case ResponseTypeEnum.DoNothing:
                    LekerdezesIdopontRogzites(DownloadType.LocalTorzs);
                    break;

                case ResponseTypeEnum.YesPlease:
                    var client = CikUpdaterServiceBroker.GetClient();
                    try
                    {
                        Logolas.Instance.Info("Titkosító kulcs beszerzése indul");

                        UpdaterGenericRequest request = new UpdaterGenericRequest();
                        request.DesktopId = DesktopIdManager.GetDesktopId();
                        request.SAPVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;
                        request.AktualisVerzio = Application.Current.Verzio;
                        request.AktivaciosKod = FelhasznaloEntity.AktualisFelhasznalo.AktivaciosKod;
                        // Type 1 with the task id asks for this download's key; type 2 is sent
                        // after a LocalTorzs download completes, in task_StateChanged.
                        request.GenericRequestType = 1;
                        request.GenericRequestTypeSpecified = true;
                        request.GenericRequestData = response.TaskId;

                        var wrapper = new genericUpdaterFunction();
                        wrapper.xoRequest = request;
                        genericUpdaterFunctionResponse wrapperResponse;
                        client.genericUpdaterFunction(CikUpdaterServiceBroker.GetRequestHeader(), wrapper, out wrapperResponse);
                        var responseKey = wrapperResponse?.genericUpdaterFunctionResult;
                        // Any other answer type starts no download; only the log line below
                        // records it.
                        if (responseKey.GenericResponseType == 1)
                        {
                            key = responseKey.GenericResponseData;

                            string u = response.URL;
                            var uu = new Uri(u);
                            // Uri.LocalPath leaves out the query, so a URL path ending in
                            // "/CIK_7_AB_1.ugyfelfajl" gives "CIK_7_AB_1.ugyfelfajl.ckk", the name
                            // BeginUpdateLocalData looks for beside the downloaded file.
                            string keyFileName = Path.Combine(FelhasznaloEntity.AktualisFelhasznalo.TorzsKonyvtarPath,
                            string.Format("{0}.ckk", System.IO.Path.GetFileName(uu.LocalPath)));
                            if (Sickratizer.Instance.WriteKeyToFile(key, keyFileName))
                            {
                                var dt = DownloadManager.Instance.NewDownloadTask(DownloadType.LocalTorzs, u, FelhasznaloEntity.AktualisFelhasznalo.TorzsKonyvtarPath, keyFileName);

                                // The handlers record the completion time and are removed again in
                                // task_Disposing.
                                dt.StateChanged += task_StateChanged;
                                dt.Disposing += task_Disposing;
                            }
                        }
                        Logolas.Instance.InfoFormat("Titkosító kulcs beszerzése {0}", responseKey.GenericResponseType);

                    }
                    catch (Exception e)
                    {
                        Logolas.Instance.Error("Sikertelen szolgáltatás hívás (Titkosító kulcs beszerzése)!", e);

                    }
                    break;
            }
        }

        /// <summary>
        /// Signature of the check and download calls for one global data type.
        /// </summary>
        private delegate UpdateRequestResponse GlobalBeginUpdateDelegate(GlobalTorzsTipusEnum torzsTipus);

        /// <summary>
        /// Async state for the global calls: the delegate for EndInvoke and the data type, from
        /// which the callback derives its DownloadType.
        /// </summary>
        private class DelegateGlobalTipusPair
        {
            public GlobalBeginUpdateDelegate Del { get; set; }
            public GlobalTorzsTipusEnum Tipus { get; set; }
        }

        /// <summary>
        /// Maps a global data type to its DownloadType; any unlisted value falls back to
        /// GlobalCimadatok. GlobalUpdateCallback repeats this mapping inline, so a new type has to
        /// be added in both places, as well as in LekerdezesIdopontokFelolvasasa and
        /// LekerdezesIdopontRogzites.
        /// </summary>
        private DownloadType toDownloadType(GlobalTorzsTipusEnum torzsTipus)
        {
            DownloadType dt = DownloadType.GlobalCimadatok;
            switch (torzsTipus)
            {
                case GlobalTorzsTipusEnum.cimadatok:
                    dt = DownloadType.GlobalCimadatok;
                    break;
                case GlobalTorzsTipusEnum.iranyitoszamok:
                    dt = DownloadType.GlobalIranyitoszamok;
                    break;
                case GlobalTorzsTipusEnum.jellegek:
                    dt = DownloadType.GlobalJellegek;
                    break;
                case GlobalTorzsTipusEnum.korzetszamok:
                    dt = DownloadType.GlobalKorzetszamok;
                    break;
                case GlobalTorzsTipusEnum.kozteruletek:
                    dt = DownloadType.GlobalKozteruletek;
                    break;
                case GlobalTorzsTipusEnum.idoablak:
                    dt = DownloadType.GlobalIdoablakok;
                    break;
                case GlobalTorzsTipusEnum.hulladek:
                    dt = DownloadType.GlobalHulladekok;
                    break;
                case GlobalTorzsTipusEnum.orszag:
                    dt = DownloadType.GlobalOrszagok;
                    break;
                case GlobalTorzsTipusEnum.valuta:
                    dt = DownloadType.GlobalValutak;
                    break;
                case GlobalTorzsTipusEnum.valasztas:
                    dt = DownloadType.GlobalValasztasok;
                    break;
            }
            return dt;
        }

        /// <summary>
        /// Asks whether one global data type has changed since its last recorded time. The failure
        /// counter is a single field for all ten types, whose checks run concurrently, so failures
        /// of different types add up and can reach the limit within one cycle, while a success of
        /// any type resets it.
        /// </summary>
        private UpdateRequestResponse BeginCheckForGlobalTorzsUpdates(GlobalTorzsTipusEnum torzsTipus)
        {
            var client = CikUpdaterServiceBroker.GetClient();
            var request = new UpdateRequestGlobalTorzs()
            {
                DesktopId = DesktopIdManager.GetDesktopId(),
                SAPVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito,
                UtolsoFrissitesDatuma = this._lastDownloads[toDownloadType(torzsTipus)],
                UtolsoFrissitesDatumaSpecified = true,
                TorzsTipus = torzsTipus,
                TorzsTipusSpecified = true
            };

            try
            {
                Logolas.Instance.InfoFormat("Globális törzsadat frissítések ellenőrzése indul ({0})", torzsTipus);
                this._tryCountCheckForUpdateGlobal += 1;
                var wrapper = new shallUpdateGlobal();
                wrapper.xoRequest = request;
                shallUpdateGlobalResponse wrapperResponse;
                client.shallUpdateGlobal(CikUpdaterServiceBroker.GetRequestHeader(), wrapper, out wrapperResponse);
                var response = wrapperResponse?.shallUpdateGlobalResult;
                this._tryCountCheckForUpdateGlobal = 0;

                Logolas.Instance.InfoFormat("Globális frissítések ellenőrzése ({0}): {1}", torzsTipus, response.ResponseType);
                return response;

            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Sikertelen szolgáltatás hívás (globális törzs frissítések ellenőrzése)!", ex);
                if ((this._maxOnlineUpdateCheckTryCount > 0) && (this._tryCountCheckForUpdateGlobal >= this._maxOnlineUpdateCheckTryCount))
                {
                    return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.DoNothing };
                }
                return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.TryLater };
            }

            finally
            {
                this.DecrementAktivServiceHivasok();

            }
        }

        /// <summary>
        /// Same dispatch as for LocalTorzs, per data type: DoNothing records that type's time,
        /// YesPlease chains BeginUpdateGlobal with a fresh pair, and TryLater leaves the time
        /// unchanged.
        /// </summary>
        private void CheckForGlobalTorzsUpdatesCallback(IAsyncResult ar)
        {
            var aso = ar.AsyncState as DelegateGlobalTipusPair;
            var dele = aso.Del;
            DownloadType dtype = toDownloadType(aso.Tipus);

            var response = dele.EndInvoke(ar);

            switch (response.ResponseType)
            {
                case ResponseTypeEnum.DoNothing:
                    this.LekerdezesIdopontRogzites(dtype);
                    break;

                case ResponseTypeEnum.YesPlease:
                    GlobalBeginUpdateDelegate del = this.BeginUpdateGlobal;
                    IncrementAktivServiceHivasok();
                    del.BeginInvoke(aso.Tipus, GlobalUpdateCallback, new DelegateGlobalTipusPair() { Del = del, Tipus = aso.Tipus });
                    break;

                case ResponseTypeEnum.TryLater:
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Requests the download address for one global data type. Unlike the check, which sends
        /// the recorded time, this sends DateTime.MinValue as the last-update date. It shares
        /// _tryCountUpdateGlobal across all types in the same way.
        /// </summary>
        private UpdateRequestResponse BeginUpdateGlobal(GlobalTorzsTipusEnum tipus)
        {
            var client = CikUpdaterServiceBroker.GetClient();


            var request = new UpdateRequestGlobalTorzs()
            {
                DesktopId = DesktopIdManager.GetDesktopId(),
                SAPVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito,
                TorzsTipus = tipus,
                TorzsTipusSpecified = true,
                UtolsoFrissitesDatuma = DateTime.MinValue,
                UtolsoFrissitesDatumaSpecified = true
            };

            try
            {
                Logolas.Instance.InfoFormat("Globális törzsadat frissítés letöltése indul ({0})",tipus);
                this._tryCountUpdateGlobal += 1;
                var wrapper = new UpdateGlobal();
                wrapper.xoRequest = request;
                UpdateGlobalResponse wrapperResponse;
                client.UpdateGlobal(CikUpdaterServiceBroker.GetRequestHeader(), wrapper, out wrapperResponse);
                var response = wrapperResponse?.UpdateGlobalResult;
                this._tryCountUpdateGlobal = 0;
                Logolas.Instance.InfoFormat("Globális frissítés ({0}): {1} ({2})", tipus, response.ResponseType, response.URL);
                return response;
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Sikertelen szolgáltatás hívás (globális törzs letöltése)!", ex);
                if ((this._maxOnlineUpdateCheckTryCount > 0) && (this._tryCountUpdateGlobal >= this._maxOnlineUpdateCheckTryCount))
                {
                    return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.DoNothing };
                }
                return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.TryLater };
            }

            finally
            {
                this.DecrementAktivServiceHivasok();

            }
        }

        /// <summary>
        /// On YesPlease a download task is created into GlobalKonyvtarPath with no key file, the
        /// folder where BeginUpdateGlobalData looks for the listed file names. DoNothing records
        /// the time and TryLater does nothing.
        /// </summary>
        private void GlobalUpdateCallback(IAsyncResult ar)
        {
            var aso = ar.AsyncState as DelegateGlobalTipusPair;
            var dele = aso.Del;
            DownloadType dtype = DownloadType.GlobalCimadatok;
            GlobalTorzsTipusEnum type = aso.Tipus;
            switch (type)
            {
                case GlobalTorzsTipusEnum.cimadatok:
                    dtype = DownloadType.GlobalCimadatok;
                    break;
                case GlobalTorzsTipusEnum.iranyitoszamok:
                    dtype = DownloadType.GlobalIranyitoszamok;
                    break;
                case GlobalTorzsTipusEnum.jellegek:
                    dtype = DownloadType.GlobalJellegek;
                    break;
                case GlobalTorzsTipusEnum.korzetszamok:
                    dtype = DownloadType.GlobalKorzetszamok;
                    break;
                case GlobalTorzsTipusEnum.kozteruletek:
                    dtype = DownloadType.GlobalKozteruletek;
                    break;
                case GlobalTorzsTipusEnum.idoablak:
                    dtype = DownloadType.GlobalIdoablakok;
                    break;
                case GlobalTorzsTipusEnum.hulladek:
                    dtype = DownloadType.GlobalHulladekok;
                    break;
                case GlobalTorzsTipusEnum.orszag:
                    dtype = DownloadType.GlobalOrszagok;
                    break;
                case GlobalTorzsTipusEnum.valuta:
                    dtype = DownloadType.GlobalValutak;
                    break;
                case GlobalTorzsTipusEnum.valasztas:
                    dtype = DownloadType.GlobalValasztasok;
                    break;
            }
            Logolas.Instance.InfoFormat("Globális update callback ({0})", dtype);
            var response = dele.EndInvoke(ar);

            switch (response.ResponseType)
            {
                case ResponseTypeEnum.DoNothing:
                    this.LekerdezesIdopontRogzites(dtype);
                    break;
                case ResponseTypeEnum.YesPlease:
                    string u = response.URL;
                    var task = DownloadManager.Instance.NewDownloadTask(dtype, u, GlobalKonyvtarPath, null);
                    task.StateChanged += task_StateChanged;
                    task.Disposing += task_Disposing;
                    break;
                case ResponseTypeEnum.TryLater:
                    break;
            }
        }


        /// <summary>
        /// Asks whether a newer program version exists, sending _latestVersion as the current
        /// version.
        /// </summary>
        private UpdateRequestResponse BeginCheckForSoftwareUpdates()
        {
            var client = CikUpdaterServiceBroker.GetClient();
            var request = new UpdateRequestBase();
            request.DesktopId = DesktopIdManager.GetDesktopId();
            request.AktualisVerzio = _latestVersion;

            try
            {
                Logolas.Instance.Info("Szoftver frissítések keresése indul");
                this._tryCountCheckForUpdateSoftware += 1;
                var wrapper = new shallUpdateSoftware();
                wrapper.xoRequest = request;
                shallUpdateSoftwareResponse wrapperResponse;
                client.shallUpdateSoftware(CikUpdaterServiceBroker.GetRequestHeader(), wrapper, out wrapperResponse);
                var response = wrapperResponse?.shallUpdateSoftwareResult;
                this._tryCountCheckForUpdateSoftware = 0;
                Logolas.Instance.InfoFormat("Szoftver frissítések keresése: ({0})", response.ResponseType);
                return response;

            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Hiba történt a szoftver frissítések keresése közben!", ex);
                if ((this._maxOnlineUpdateCheckTryCount > 0) && (this._tryCountCheckForUpdateSoftware >= this._maxOnlineUpdateCheckTryCount))
                {
                    return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.DoNothing };
                }
                return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.TryLater };
            }

            finally
            {
                this.DecrementAktivServiceHivasok();

            }
        }

        /// <summary>
        /// DoNothing records the software check time, YesPlease chains BeginUpdateSoftware, and
        /// TryLater waits for the next cycle.
        /// </summary>
        private void CheckForSoftwareUpdatesCallback(IAsyncResult ar)
        {
            var dele = ar.AsyncState as BeginUpdateDelegate;
            var response = dele.EndInvoke(ar);
            switch (response.ResponseType)
            {
                case ResponseTypeEnum.DoNothing:
                    this.LekerdezesIdopontRogzites(DownloadType.SoftwareUpdate);
                    break;
                case ResponseTypeEnum.YesPlease:
                    BeginUpdateDelegate del = this.BeginUpdateSoftware;
                    IncrementAktivServiceHivasok();
                    del.BeginInvoke(UpdateSoftwareCallback, del);
                    break;
                case ResponseTypeEnum.TryLater:
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Asks for the download address of the newer version, with the same request and failure
        /// rule as the check but a counter of its own.
        /// </summary>
        private UpdateRequestResponse BeginUpdateSoftware()
        {
            var client = CikUpdaterServiceBroker.GetClient();
            var request = new UpdateRequestBase();
            request.DesktopId = DesktopIdManager.GetDesktopId();
            request.AktualisVerzio = _latestVersion;

            try
            {
                Logolas.Instance.Info("Szoftver frissítés letöltése indul");
                this._tryCountUpdateSoftware += 1;
                var wrapper = new UpdateSoftware();
                wrapper.xoRequest = request;
                UpdateSoftwareResponse wrapperResponse;
                client.UpdateSoftware(CikUpdaterServiceBroker.GetRequestHeader(), wrapper, out wrapperResponse);
                var response = wrapperResponse?.UpdateSoftwareResult;
                this._tryCountUpdateSoftware = 0;

                Logolas.Instance.InfoFormat("Szoftver frissítés válasz: ({0})", response.ResponseType);
                return response;
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Hiba történt a frissítés letöltése közben!", ex);
                if ((this._maxOnlineUpdateCheckTryCount > 0) && (this._tryCountUpdateSoftware >= this._maxOnlineUpdateCheckTryCount))
                {
                    return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.DoNothing };
                }
                return new UpdateRequestResponse() { ResponseType = ResponseTypeEnum.TryLater };
            }
            finally
            {
                this.DecrementAktivServiceHivasok();
            }
        }

        /// <summary>
        /// YesPlease starts a download into UpdateKonyvtarPath, where GetUpdateToInstall later
        /// picks the newest installer; nothing is installed from here.
        /// </summary>
        private void UpdateSoftwareCallback(IAsyncResult ar)
        {
            var onlineUpdateDelegate = ar.AsyncState as BeginUpdateDelegate;

            var response = onlineUpdateDelegate.EndInvoke(ar);
            switch (response.ResponseType)
            {
                case ResponseTypeEnum.DoNothing:
                    this.LekerdezesIdopontRogzites(DownloadType.SoftwareUpdate);
                    break;
                case ResponseTypeEnum.YesPlease:
                    string u = response.URL;
                    var task = DownloadManager.Instance.NewDownloadTask(DownloadType.SoftwareUpdate, u, UpdateKonyvtarPath, null);
                    task.StateChanged += task_StateChanged;
                    task.Disposing += task_Disposing;
                    break;
                case ResponseTypeEnum.TryLater:
                    break;
            }
        }

        /// <summary>
        /// Removes both handlers so the disposed task no longer refers to this instance.
        /// </summary>
        private void task_Disposing(object sender, EventArgs e)
        {

            if (sender is DownloadTask)
            {
                DownloadTask task = sender as DownloadTask;
                task.StateChanged -= task_StateChanged;
                task.Disposing -= task_Disposing;
            }
        }

        /// <summary>
        /// Acts only on Completed. The type's time is recorded as now, non-LocalTorzs types raise
        /// NeedTorzsUpdate, and a completed LocalTorzs download is followed by a generic request of
        /// type 2 whose exceptions are swallowed. Other states are ignored, so a failed download
        /// records no time and the type is checked again on the next cycle.
        /// </summary>
        private void task_StateChanged(object sender, EventArgs e)
        {
            if (sender is DownloadTask)
            {
                DownloadTask task = sender as DownloadTask;
                if (task.State == DownloadState.Completed)
                {
                    LekerdezesIdopontRogzites(task.Type);
                    // SoftwareUpdate also counts as non-LocalTorzs here, so a finished installer
                    // download raises NeedTorzsUpdate as well.
                    if (task.Type != DownloadType.LocalTorzs)
                    {
                        OnNeedTorzsUpdate();
                    }

                    if (task.Type == DownloadType.LocalTorzs)
                    {
                        var client = CikUpdaterServiceBroker.GetClient();
                        try
                        {
                            UpdaterGenericRequest request = new UpdaterGenericRequest();
                            request.DesktopId = DesktopIdManager.GetDesktopId();
                            request.SAPVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;
                            request.AktualisVerzio = Application.Current.Verzio;
                            request.AktivaciosKod = FelhasznaloEntity.AktualisFelhasznalo.AktivaciosKod;
                            request.GenericRequestType = 2;
                            request.GenericRequestTypeSpecified = true;

                            var wrapper = new genericUpdaterFunction();
                            wrapper.xoRequest = request;
                            genericUpdaterFunctionResponse wrapperResponse;
                            client.genericUpdaterFunction(CikUpdaterServiceBroker.GetRequestHeader(), wrapper, out wrapperResponse);
                            var responseKey = wrapperResponse?.genericUpdaterFunctionResult;
                        }
                        catch
                        {
                        }
                    }
                }
            }
        }

        #endregion Ell rz sek

        /// <summary>
        /// Static field initializer: the constructor runs when the type is first used, so registry
        /// and database problems show up at that moment.
        /// </summary>
        private static UpdateManager _instance = new UpdateManager();

    }
}
