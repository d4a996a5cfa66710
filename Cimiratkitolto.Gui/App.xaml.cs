/*
 * Runs the WPF application's startup and login sequence. OnStartup sets up logging, ensures the
 * global database exists, takes the session lock, enforces the multi-user setting, offers a
 * downloaded update, starts a background load of address data and shows the login window. After
 * login the local database is set, the user logged into the session, the database migrated if
 * needed and an activation code obtained; AktivaciosKodBiztositva then opens the main window,
 * waits for the background load and runs the after-login action chain. Other members forward to
 * the main window, choose printer settings, start the setup helper and relay tile and scan events.
 */
using log4net.Config;

using System;
using System.ComponentModel;
using System.Configuration;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Management;
using System.Security.Principal;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Threading;
using Cimiratkitolto.DataRepository;
using static Cimiratkitolto.DataRepository.Config;
using Cimiratkitolto.Gui.View;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;

using Telerik.Windows.Controls;
using WPFLocalizeExtension.Engine;
using Application = System.Windows.Application;
using Drawing = System.Drawing.Printing;

namespace Cimiratkitolto.Gui
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// Filled once in OnStartup from the OnLineMode app setting; when true,
        /// AktivaciosKodBiztositva also checks for updates online after login.
        /// </summary>
        public bool IsOnlineActive
        {
            get { return _isOnlineActive; }
            set { _isOnlineActive = value; }
        }

        /// <summary>
        /// Reads and writes the static FelhasznaloEntity.AktualisFelhasznalo, so code that uses the
        /// static directly sees the same user as code going through App.Current.
        /// </summary>
        public FelhasznaloEntity AktualisFelhasznalo
        {
            get { return FelhasznaloEntity.AktualisFelhasznalo; }
            set { FelhasznaloEntity.AktualisFelhasznalo = value; }
        }

        /// <summary>
        /// Gets the current
        /// <see cref="T:System.Windows.Application"/>
        /// object.
        /// </summary>
        public new static App Current
        {
            // Hides the base property with a typed one; the cast throws InvalidCastException if
            // the running Application is not this class.
            get { return (App)Application.Current; }
        }

        /// <summary>
        /// Each lock is created on first access and then cached in its backing field; the boolean
        /// argument is the only difference between the two locks.
        /// </summary>
        public ILock JegyzekNyitasLock { get { return _jegyzekNyitasLock ?? (_jegyzekNyitasLock = LockManager.createjegyzekNyitasLock(false)); } }
        public ILock LehivasosJegyzekNyitasLock { get { return _lehivasosJegyzekNyitasLock ?? (_lehivasosJegyzekNyitasLock = LockManager.createjegyzekNyitasLock(true)); } }

        /// <summary>
        /// Collects after-login actions with priorities; it is run in AktivaciosKodBiztositva once
        /// the main window is shown, and the tile-maximizing action is added there with
        /// int.MaxValue as its priority.
        /// </summary>
        private readonly ActionChain _actionChain = new ActionChain();
        /// <summary>
        /// Stays null until LoginSuccessful assigns EmailManager.Instance, which is why ExitFromApp
        /// checks it before stopping.
        /// </summary>
        public EmailManager EmailManager;

        /// <summary>
        /// Holds the activation-code window only while it is open; AktivaciosKodBiztositva closes
        /// it and sets this back to null.
        /// </summary>
        private wAktivaciosKodBeszerzesValaszto _aktivaciosKodWindow;
        /// <summary>
        /// Started in OnStartup before the login window is shown, so it is set by the time any
        /// login handler reads it.
        /// </summary>
        private Task _cimadatManagerInitTask = null;
        private bool _isOnlineActive = false;
        private ILock _jegyzekNyitasLock = null;
        private ILock _lehivasosJegyzekNyitasLock = null;
        private LoginWindow _login;
        private MainWindow _mainWindow;

        /// <summary>
        /// Set when a downloaded update is declined or cannot be installed. While true, OnStartup
        /// skips UpdateGlobalData and AktivaciosKodBiztositva skips UpdateLocalData.
        /// </summary>
        private static bool _softwareUpdateCancelled = false;

        public DialogService SharedDialogService = new DialogService();

        public bool IsLehivasosTiltva { get; set; }

        /// <summary>
        /// Forwards straight to the main window with no null check, so it can only be used after
        /// AktivaciosKodBiztositva has created that window.
        /// </summary>
        public bool IsBusy
        {
            get { return _mainWindow.IsBusy; }
            set { _mainWindow.IsBusy = value; }
        }

        public string IsBusyText
        {
            get { return _mainWindow.IsBusyText; }
            set { _mainWindow.IsBusyText = value; }
        }

        /// <summary>
        /// Unlike IsBusy, this is guarded: before the main window exists the getter returns an
        /// empty string and the setter does nothing.
        /// </summary>
        public string ActiveTileHeader
        {
            get { return _mainWindow != null ? _mainWindow.AktivTileHeader : string.Empty; }
            set { if (_mainWindow != null) _mainWindow.AktivTileHeader = value; }
        }

        public int FolyamatbanLevoVarazslokSzama;

        /// <summary>
        /// The lambda reads _mainWindow when it is invoked, not when the property is read, so the
        /// function can be fetched early but must only be called once the main window exists.
        /// </summary>
        public Func<string, System.Drawing.Bitmap> QrCodeGenerateFunc
        {
            get { return s => _mainWindow.GetQrKod(s); }
        }

        public AddressParser AddressParser
        {
            get { return AddressParser.getInstance(); }
        }

        /// <summary>
        /// A minimized window is resized through SetAblakMeret before activation; the Application's
        /// MainWindow is activated, which after login is the window that contains the main view.
        /// </summary>
        public void ActivateMainWindow()
        {
            if (_mainWindow != null)
            {
                if (_mainWindow.WindowState == WindowState.Minimized)
                {
                    _mainWindow.SetAblakMeret();
                }
                Application.Current.MainWindow.Activate();
                _mainWindow.Focus();
            }
        }

        /// <summary>
        /// Re-reads the current user by its Id through a new FelhasznalokManager and replaces the
        /// shared current user; a current user must already be set.
        /// </summary>
        public void ReloadAktualisFelhasznalo()
        {
            FelhasznalokManager fm = new FelhasznalokManager();
            Current.AktualisFelhasznalo = fm.GetFelhasznalo(Current.AktualisFelhasznalo.Id);
        }

        /// <summary>
        /// Items take part in the run made by AktivaciosKodBiztositva only if they are added before
        /// it; RunActionChain calls run on the same chain on demand.
        /// </summary>
        public void AddAfterLoiginAction(int priority, ActionChainItem action)
        {
            _actionChain.addItem(priority, action);
        }

        public void RunActionChain()
        {
            _actionChain.run();
        }

        public void MaximizeTile(TileTipusok tile, bool osszesTobbiTileLetiltasa = false)
        {
            _mainWindow.MaximizeTile(tile, osszesTobbiTileLetiltasa);
        }

        public event EventHandler<TileMaximizedEventArgs> TileMaximized;

        /// <summary>
        /// Raises TileMaximized with the given key; when no handler is attached nothing happens.
        /// </summary>
        public void OnTileMaximized(string key)
        {
            if (TileMaximized != null) TileMaximized(this, new TileMaximizedEventArgs(key));
        }

        public class TileMaximizedEventArgs : EventArgs
        {
            public TileMaximizedEventArgs(string pKey)
            {
                Key = pKey;
            }

            public string Key { get; set; }
        }

        /// <summary>
        /// Tile kinds passed to MaximizeTile; Fokepernyo is the tile UtolsoAfterLoginAction
        /// maximizes at the end of the after-login chain.
        /// </summary>
        public enum TileTipusok
        {
            PartnerTorzs,
            Beallitasok,
            Fokepernyo
        };


        /// <summary>
        /// Stops the running downloads, optionally the e-mail manager, and ends the session.
        /// </summary>
        /// <param name="emailStop">
        /// if the Stop of the Emailmanager is topmost and runs in a differend thread than the main window, it has to be executed explecitly!
        /// </param>
        public void ExitFromApp(bool emailStop = false)
        {
            // Pending downloads are cancelled before anything else, and the session is ended last,
            // after the optional e-mail stop.
            Logic.Download.DownloadManager.Instance.CancelAll();
            // The e-mail manager is stopped only on request and only if one exists; when
            // EndStop(10000) reports false, EndStop(true) is called as the second step.
            if (emailStop && Current.EmailManager != null)
            {
                Current.EmailManager.BeginStop();
                if (!Current.EmailManager.EndStop(10000))
                {
                    Current.EmailManager.EndStop(true);
                }
            }
            SessionManager.Instance.EndSession();
        }

        /// <summary>
        /// Calls ExitFromApp with its default, so the e-mail manager is not stopped on this path;
        /// only downloads and the session are handled.
        /// </summary>
        protected override void OnExit(ExitEventArgs e)
        {
            ExitFromApp();
            base.OnExit(e);
        }

        /// <summary>
        /// Ellenőrzi, hogy van-e még feladójegyzék-bejegyzésre elegendő érvényes ragszám, szükség esetén elindítja a vonalkódnyomtatást.
        /// </summary>
        public bool RagszamEllenorzes(bool isUjJegyzek, bool isSilent, int szuksegesMennyiseg, int iRagszamKategoria)
        {
            // Returns false whenever the main window has not been created yet, that is before the
            // activation code is confirmed.
            return _mainWindow != null ? _mainWindow.RagszamEllenorzes(isUjJegyzek, isSilent, szuksegesMennyiseg, iRagszamKategoria) : false;
        }

        public App()
        {
        }

        /// <summary>
        /// Any exception in the outer try, including a FormatException from a malformed OnLineMode
        /// value, ends in the catch at the bottom, which shows the startup error page and shuts
        /// down with exit code 1 when it is closed.
        /// </summary>
        protected override void OnStartup(StartupEventArgs e)
        {
            try
            {
                //  A Timeline.DesiredFrameRateProperty megváltoztatják az animációk minőségét
                Timeline.DesiredFrameRateProperty.OverrideMetadata(
                     typeof(Timeline),
                     new FrameworkPropertyMetadata { DefaultValue = 5 }
                );
            }
            catch (Exception) { }
            // Logging is configured first so that every later step, including the fatal paths, can
            // write to the log.
            try
            {
                XmlConfigurator.Configure();
                Logolas.Instance.Info("A Címiratkitöltő alkalmazás indul...");
                // With OnMainWindowClose, the app exits only when the window currently assigned as
                // MainWindow closes. This is why MainWindow is reassigned to the activation window
                // and then to the main window before the login window is closed.
                Current.ShutdownMode = ShutdownMode.OnMainWindowClose;
                Database.LogChangesDuringSave = false;
                // Convert.ToBoolean returns false for a missing (null) setting, so offline mode is
                // the default; text other than true or false throws.
                _isOnlineActive = Convert.ToBoolean(ConfigurationManager.AppSettings["OnLineMode"]);

                // Ha nem létezik még az adatbázis, létrehozzuk, hogy ne kelljen indulás után regisztrációt csinálni
                GlobalDbEllenorzes();

                try
                {
                    // A failure here is logged as fatal and rethrown with a localized message, so
                    // the outer catch stops startup.
                    DesktopIdManager.GetDesktopId();
                }
                catch (Exception ex)
                {
                    Logolas.Instance.Fatal("Nem generálható desktop ID!", ex);
                    throw new ApplicationException(Logic.Common.Lokalizacio.Instance.GetUIString("NEM_GENERALHATO_DESKTOP_ID"), ex);
                }

                // A null lock means the session could not be started; HibauzenetEsLeallitas only
                // shows the alert, so the explicit return is what stops the rest of startup.
                var sessionLock = SessionManager.Instance.StartSession();
                if (sessionLock == null)
                {
                    Logolas.Instance.Fatal("Login nem engedélyezett! Lockolva van!");
                    HibauzenetEsLeallitas("FUNKCIO_LOCKOLT");
                    return;
                }
                                
                // IS_MULTI_USER is read from the global database with false as the default and
                // stored statically for later checks.
                using (UnitOfWorkGlobalDb GlobalUnitOfWork = new UnitOfWorkGlobalDb())
                {
                    BeallitasokManager.IsMultiUser = GlobalUnitOfWork.Beallitasok.GetErtek<bool>("IS_MULTI_USER", false);                    
                }

                // When another user is already logged in and multi-user mode is off, startup shows
                // an error and stops; the shutdown happens when the alert is closed.
                if (SessionManager.Instance.VanMasBejelentkezettFelhasznalo() && !BeallitasokManager.IsMultiUser)
                {                    
                    if (!BeallitasokManager.IsMultiUser)
                    {                    
                        HibauzenetEsLeallitas("TOBB_FELHASZNALO_NINCS_ENGEDELYEZVE");                        
                    }
                                        
                    return;
                }

                #region Verzióellenőrzés

                _softwareUpdateCancelled = false;

                // Filled by the update-install catch blocks and shown only after the login window
                // is up, so the message appears over it.
                DialogParameters admin_message = null;

                // Theme, accent colour and the TextBox handler are set before the first window is
                // constructed.
                StyleManager.ApplicationTheme = new Windows8Theme();
                Windows8Palette.Palette.AccentColor = Color.FromRgb(0X01, 0X63, 0X30);

                // Registers a class-wide handler, so every TextBox in the app selects its whole
                // text when it gets focus.
                EventManager.RegisterClassHandler(typeof(TextBox), UIElement.GotFocusEvent, new RoutedEventHandler(TextBox_GotFocus));
                _login = new LoginWindow();
                // The login view is hosted in a Window found through ParentOfType; that Window
                // becomes MainWindow, so closing it shuts the app down until MainWindow is
                // reassigned.
                Application.Current.MainWindow = _login.ParentOfType<Window>();

                try
                {
                    // The session lock is released while the update is offered and must be
                    // re-acquired below unless the process exits for the install.
                    if (UpdateManager.Instance.HasDownloadedUpdate())
                    {
                        try
                        {
                            sessionLock.release();
                            bool? bContinueAccepted = null;

                            // bContinueAccepted is read right after Confirm returns, so this
                            // relies on Confirm blocking until the dialog closes. If it did not,
                            // the value would still be null and count as a refusal.
                            Gui.MainWindow.Confirm(new DialogParameters()
                            {
                                CancelButtonContent = Logic.Common.Lokalizacio.Instance.GetUIString("MEGSEM").ToUpper(),
                                OkButtonContent = Logic.Common.Lokalizacio.Instance.GetUIString("IGEN").ToUpper(),
                                Header = Logic.Common.Lokalizacio.Instance.GetUIString("MEGEROSITES"),
                                Content = Logic.Common.Lokalizacio.Instance.GetUIString("SZOFTVER_FRISSITES_ADMINMODE"),
                                Closed = delegate (object sX, WindowClosedEventArgs eX)
                                {
                                    bContinueAccepted = eX.DialogResult;
                                }
                            });

                            // Only an explicit OK installs. False or null marks the update as
                            // cancelled, which also suppresses the global and local data updates.
                            if (bContinueAccepted == true)
                            {
                                // After UpdateSoftware starts the install, the process ends with
                                // exit code 0 and no further startup runs.
                                UpdateManager.Instance.UpdateSoftware();
                                try
                                {
                                    sessionLock.release();
                                }
                                catch (Exception) { }

                                Logolas.Instance.Info("Verziófrissítés elindítva, az alkalmazás leáll...");
                                System.Environment.Exit(0);
                            }
                            else
                            {
                                _softwareUpdateCancelled = true;
                            }
                        }
                        catch (NotAdministratorException)
                        {
                            // Each known refusal (not administrator, not host machine, user logged
                            // in) marks the update cancelled and stores a localized message for
                            // later; any other exception is only logged.
                            _softwareUpdateCancelled = true;
                            admin_message = new DialogParameters()
                            {
                                Content = Logic.Common.Lokalizacio.Instance.GetUIString("LETOLTOTT_VERZIO_NEM_TELEPITHETO_NEM_ADMIN")
                            };
                        }
                        catch (NotHostMachineException)
                        {
                            _softwareUpdateCancelled = true;
                            admin_message = new DialogParameters()
                            {
                                Content = Logic.Common.Lokalizacio.Instance.GetUIString("LETOLTOTT_VERZIO_NEM_TELEPITHETO_NEM_HOSZT")
                            };
                        }
                        catch (UserLoggedInException)
                        {
                            _softwareUpdateCancelled = true;
                            admin_message = new DialogParameters()
                            {
                                Content = Logic.Common.Lokalizacio.Instance.GetUIString("LETOLTOTT_VERZIO_NEM_TELEPITHETO_BEJELENTKEZETT_USER")
                            };
                        }
                        catch (Exception ex)
                        {
                            _softwareUpdateCancelled = true;
                            Logolas.Instance.Info("Az alkalmazás nem frissíthető!", ex);
                        }

                        // Runs after every path that did not exit, including each caught
                        // exception, so the session lock is held again before login, or startup stops.
                        if (!sessionLock.aquire())
                        {
                            Logolas.Instance.Fatal("Login nem engedélyezett! Lockolva van!");
                            HibauzenetEsLeallitas("FUNKCIO_LOCKOLT");
                            return;
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Errors while looking for a downloaded update are logged and startup
                    // continues, with _softwareUpdateCancelled holding whatever state it reached.
                    Logolas.Instance.Error("Váratlan hiba történt a letöltött szoftver verzió keresése közben.", ex);
                }


                // Global master data is refreshed only when no downloaded update was declined or
                // blocked; failures are logged and do not stop startup.
                if (!_softwareUpdateCancelled)
                {
                    try
                    {
                        UpdateManager.Instance.UpdateGlobalData();
                    }
                    catch (Exception ex)
                    {
                        Logolas.Instance.Error("Váratlan hiba történt a globális törzsadatok betöltése közben!", ex);
                    }
                }
                #endregion

                #region CimadatManager Task
                // Runs on a thread-pool thread during login: the partner check is initialized
                // first, then the address-data singleton is created. Exceptions stay inside the
                // task and surface when AktivaciosKodBiztositva waits on it.
                _cimadatManagerInitTask = Task.Factory.StartNew(() =>
                {
                    FillKorzetSzamok();
                    CimAdatokManager.GetInstance();
                });
                #endregion

                // Handlers are attached before Show so that neither a login nor a close can be
                // missed.
                _login.LoginSuccessful += LoginSuccessful;
                _login.CloseEvent += new System.EventHandler(_login_CloseEvent);
                _login.Show();

                // The base call raises the Startup event after the login window is already
                // visible.
                base.OnStartup(e);

                if (admin_message != null)
                {
                    Gui.MainWindow.Alert(admin_message);

                }
            }
            catch (Exception ex)
            {
                // Last-resort handler for startup: the error is logged as fatal and the app exits
                // with code 1 once the error dialog is closed.
                Logolas.Instance.Fatal(ex);
                DialogParameters dialogParameters = new DialogParameters();
                dialogParameters.Closed += delegate (object o, WindowClosedEventArgs a) { Current.Shutdown(1); };
                dialogParameters.Content = Services.DialogService.HyperlinkDialogs.StartingErrorPage();
                Gui.MainWindow.Alert(dialogParameters);
            }
        }


        /// <summary>
        /// Finds other processes with the same name as this one, excluding its own Id. If there are
        /// none, it returns; otherwise a confirm dialog kills them all on OK, and anything else
        /// ends this process.
        /// </summary>
        private void CheckRunningApplication()
        {
            Process currentProcces = Process.GetCurrentProcess();
            var concurentProccesess = Process.GetProcessesByName(currentProcces.ProcessName).Where(p => p.Id != currentProcces.Id);
            if (concurentProccesess.Count() == 0)
            {
                return;
            }

            RadWindow.Confirm(new DialogParameters()
            {
                Content = Logic.Common.Lokalizacio.Instance.GetUIString("LETOLTOTT_VERZIO_NEM_TELEPITHETO_NEM_HOSZT"),
            }, delegate (object o, WindowClosedEventArgs e)
            {
                if (e.DialogResult.Value)
                {
                    foreach (var process in concurentProccesess)
                    {
                        process.Kill();
                    }
                }
                else
                {
                    Environment.Exit(0);
                }
            });
        }

        /// <summary>
        /// Runs on the background task started in OnStartup, before CimAdatokManager is created.
        /// </summary>
        private void FillKorzetSzamok()
        {
            PartnerEllenorzes.Init();
        }

        private void TextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            (sender as TextBox).SelectAll();
        }

        private void _login_CloseEvent(object sender, EventArgs e)
        {
            Application.Current.Shutdown();
        }

        /// <summary>
        /// Shows the localized message and logs it; Shutdown(1) runs only when the alert closes.
        /// The method itself returns right away, so every caller needs its own return to stop its
        /// flow.
        /// </summary>
        private void HibauzenetEsLeallitas(string uzenetResourceId)
        {
            string uzenet = Logic.Common.Lokalizacio.Instance.GetUIString(uzenetResourceId);
            DialogParameters dialogParameters = new DialogParameters();
            dialogParameters.Content = uzenet;
            dialogParameters.Closed += delegate (object o, WindowClosedEventArgs a) { Current.Shutdown(1); };
            Logolas.Instance.Error(uzenet);
            Gui.MainWindow.Alert(dialogParameters);
            return;
        }

        /// <summary>
        /// Only acts when the current user has UgyfelfajlImportKell above 0; cancelling the file
        /// dialog or choosing no file leads to the error-and-shutdown path.
        /// </summary>
        private void RegiAdatbazisFeltolteseTorzsadatokkal(RadBusyIndicator busyInd)
        {
            // Keeps the busy indicator's previous text so that it can be restored on completion or
            // on failure.
            string prevBusyText = "";

            if (AktualisFelhasznalo.UgyfelfajlImportKell > 0)
            {
                Services.DialogService.OpenFileDialogParameters ofp = new Services.DialogService.OpenFileDialogParameters();
                ofp.DialogTitle = Logic.Common.Lokalizacio.Instance.GetUIString("MIGRALAS_UGYFELFAJL_UZENET");
                ofp.MultiSelect = false;

                Gui.MainWindow.ShowOpenFileDialog(ofp);
                if (!ofp.SelectionConfirmed || string.IsNullOrEmpty(ofp.FileName))
                {
                    HibauzenetEsLeallitas("MIGRALAS_UTAN_ALKALMAZAS_LEALL_UZENET");
                    return;
                }

                string ugyfelFajl = ofp.FileName;
                Logic.UgyfelFajl.UgyfelFajlManager ugyfelFajlManager = new Logic.UgyfelFajl.UgyfelFajlManager();
                try
                {
                    prevBusyText = (string)busyInd.BusyContent;
                    busyInd.IsBusy = true;
                    busyInd.BusyContent = Logic.Common.Lokalizacio.Instance.GetUIString("BETOLTES");

                    // The registration runs on a BackgroundWorker and the indicator is reset in
                    // RunWorkerCompleted. Exceptions thrown inside DoWork are delivered to
                    // RunWorkerCompleted, not to the catch below, which covers only the setup
                    // steps.
                    BackgroundWorker bw = new BackgroundWorker();
                    bw.DoWork += delegate (object sender, DoWorkEventArgs e)
                    {
                        ugyfelFajlManager.RegiUgyfelRegisztracio(AktualisFelhasznalo, ugyfelFajl);
                    };
                    bw.RunWorkerCompleted += delegate (object sender, RunWorkerCompletedEventArgs e)
                    {
                        busyInd.IsBusy = false;
                        busyInd.BusyContent = prevBusyText;
                    };
                    bw.RunWorkerAsync();
                }
                catch (Exception ex)
                {
                    busyInd.IsBusy = false;
                    busyInd.BusyContent = prevBusyText;
                    Logolas.Instance.Error(ex);
                    HibauzenetEsLeallitas("MIGRALAS_UTAN_ALKALMAZAS_LEALL_UZENET");
                    return;
                }
            }
        }

        /// <summary>
        /// Order matters: the local database file is set first, then the session login is tried,
        /// and a refusal shows the lock error and stops.
        /// </summary>
        private void LoginSuccessful(object sender, EventArgs e)
        {
            string locDbName = Logic.Application.Current.LokalisAdatbazisFajl;
            AdatbazisManager adatbazisManager = new AdatbazisManager();
            adatbazisManager.SetLocalDbFileName(locDbName);

            //Nem engedélyezzük a lockolás miatt
            if (!SessionManager.Instance.LoginUser(Current.AktualisFelhasznalo.FelhasznaloNev))
            {
                HibauzenetEsLeallitas("FUNKCIO_LOCKOLT");
                return;
            }

            // Assigned only after the session login succeeds, so ExitFromApp sees null before this
            // point.
            EmailManager = EmailManager.Instance;

            #region Migráció
            string migracioError;
            // Migracio(true) is used as a check: a non-empty result starts the migration path.
            // Migracio(false) performs the migration, where an empty result means success and the
            // version is then recorded in the database.
            if (!string.IsNullOrEmpty(Logic.Application.Current.Migracio(true)))
            {
                // Migration runs only when no other user is logged in; otherwise the error is
                // logged and the app shuts down after the alert.
                if (!SessionManager.Instance.VanMasBejelentkezettFelhasznalo())
                {
                    migracioError = Logic.Application.Current.Migracio(false);
                    if (string.IsNullOrEmpty(migracioError))
                    {
                        Logic.Application.Current.VerzioRegisztralasAdatbazisba();
                    }
                    else
                    {
                        Logic.Common.Logolas.Instance.Error(migracioError);
                        HibauzenetEsLeallitas("MIGRACIO_LOKALIS_HIBA");
                        return;
                    }
                }
                else
                {
                    Logic.Common.Logolas.Instance.Error("A lokális adatbázis migrációja nem végezhető el, mert vannak bejelentkezett felhasználók!");
                    HibauzenetEsLeallitas("MIGRACIO_LOKALIS_HIBA_USER");
                    return;
                }
            }
            #endregion

            // With an existing activation code, login proceeds directly with App as the sender;
            // otherwise a modal window lets the view model raise either AktivaciosKodBiztositva or
            // ExitRequested.
            ActivationCodeManager activationCodeManager = new ActivationCodeManager();
            if (activationCodeManager.VanAktivaciosKod)
            {
                AktivaciosKodBiztositva(this, EventArgs.Empty);
            }
            else
            {
                AktivaciosKodBeszerzesViewModel vm = new AktivaciosKodBeszerzesViewModel();
                vm.AktivaciosKodBiztositva += new EventHandler(AktivaciosKodBiztositva);
                vm.ExitRequested += new EventHandler(vm_ExitRequested);
                _aktivaciosKodWindow = new wAktivaciosKodBeszerzesValaszto { DataContext = vm };
                // MainWindow moves to the activation window so that the login window can be closed
                // later without ending the app; ShowDialog blocks until that window is closed.
                Application.Current.MainWindow = _aktivaciosKodWindow.ParentOfType<Window>();
                _aktivaciosKodWindow.Owner = _login;
                _aktivaciosKodWindow.ShowDialog();
            }
        }

        /// <summary>
        /// Closes the activation window and then shuts the application down.
        /// </summary>
        private void vm_ExitRequested(object sender, EventArgs e)
        {
            _aktivaciosKodWindow.Close();
            Shutdown();
        }

        private void AktivaciosKodBiztositva(object sender, EventArgs e)
        {            
            // The main window is assigned as MainWindow first, so later closes of the login or
            // activation window do not trigger OnMainWindowClose shutdown.
            _mainWindow = new MainWindow();
            Application.Current.MainWindow = _mainWindow.ParentOfType<Window>();

            // Blocks the UI thread until the address data has loaded. A faulted task also counts
            // as completed, so it skips this wait.
            if (!_cimadatManagerInitTask.IsCompleted)
            {
                _cimadatManagerInitTask.Wait();
            }


            if (_aktivaciosKodWindow != null)
            {
                _aktivaciosKodWindow.Close();
                _aktivaciosKodWindow = null;
            }

            // Only the view model path needs unsubscribing; when called from LoginSuccessful the
            // sender is App and this is skipped.
            AktivaciosKodBeszerzesViewModel vm = sender as AktivaciosKodBeszerzesViewModel;
            if (vm != null)
            {
                vm.AktivaciosKodBiztositva -= new EventHandler(AktivaciosKodBiztositva);
                vm.ExitRequested -= new EventHandler(vm_ExitRequested);
            }

            // The final action maximizes the home tile; it is added with int.MaxValue just before
            // the chain runs.
            _actionChain.addItem(int.MaxValue, new ActionChainItem(UtolsoAfterLoginAction));

            // The main window's tile events are re-raised through App.TileStateChanged so that
            // other code can subscribe on App.
            _mainWindow.TileStateChanged += MainWindowWindowTileStateChangedEventHandler;
            _mainWindow.Show();
            _login.Close();

            // Returns immediately for a task that ran to completion; for a faulted task, this Wait
            // throws an AggregateException before the action chain runs.
            _cimadatManagerInitTask.Wait();
            _actionChain.run();
            

            // Local data is updated only when no Feladojegyzek is open and no update was
            // postponed. Otherwise the user's folder is searched, e.g. Azonosito 12 and code AB
            // give the pattern *CIK_12_AB_*.ugyfelfajl, and a match triggers a warning.
            if (!FeladojegyzekManager.Instance.VanNyitottFeladojegyzek() && !_softwareUpdateCancelled)
            {
                UpdateManager.Instance.UpdateLocalData();
            }
            else
            {
                DirectoryInfo cloudFolder = new DirectoryInfo(FelhasznaloEntity.AktualisFelhasznalo.TorzsKonyvtarPath);
                
                if (cloudFolder.Exists && cloudFolder.GetFiles(string.Format("*CIK_{0}_{1}_*.ugyfelfajl", FelhasznaloEntity.AktualisFelhasznalo.Azonosito, FelhasznaloEntity.AktualisFelhasznalo.AktivaciosKod)).Any())
                {
                    if (FeladojegyzekManager.Instance.VanNyitottFeladojegyzek() || _softwareUpdateCancelled)
                    {
                        Gui.MainWindow.Alert(new DialogParameters()
                        {
                            Content = Logic.Common.Lokalizacio.Instance.GetUIString("VAN_NYITOTT_JEGYZEK")
                        });
                        Logolas.Instance.Info("Lokális törzsadat nem telepíthető, mert van nyitott feladójegyzék vagy elhalasztott programfrissítés.");
                    }
                }
                
            }
            

            // The online update check runs only in online mode; any failure is logged and does not
            // affect the session.
            if (IsOnlineActive)
            {
                try
                {
                    UpdateManager.Instance.CheckForUpdates();
                }
                catch (Exception ex)
                {
                    Logolas.Instance.Error("Váratlan hiba történt a frissítések online keresése közben.", ex);
                }
            }
            
        }

        /// <summary>
        /// Runs as the last chain item: it shows the home tile and then enables the main window's
        /// back-to-home button.
        /// </summary>
        private void UtolsoAfterLoginAction()
        {
            _mainWindow.MaximizeTile(TileTipusok.Fokepernyo);
            Current._mainWindow.FokepernyoreVisszaGombEnabled = true;
        }

        public void SetEngedelyezettMenu(bool val)
        {
            Current._mainWindow.EngedelyezettMenu = val;
        }

        public delegate void TileStateChangedEventHandler(RadTileViewItem radTileViewItem);

        /// <summary>
        /// Re-raises the main window's tile event to App subscribers; with none attached nothing
        /// happens.
        /// </summary>
        private void MainWindowWindowTileStateChangedEventHandler(RadTileViewItem radTileViewItem)
        {
            if (TileStateChanged != null)
                this.TileStateChanged(radTileViewItem);
        }

        public event TileStateChangedEventHandler TileStateChanged;

        /// <summary>
        /// CultureInfo.GetCultureInfo throws CultureNotFoundException for an unknown name; a valid
        /// name such as hu-HU switches the localized UI strings.
        /// </summary>
        public void SetLocale(string locale)
        {
            LocalizeDictionary.Instance.Culture = CultureInfo.GetCultureInfo(locale);
        }

        #region Globális kivételkezelő

        /// <summary>
        /// The comparison uses the exact type ArgumentOutOfRangeException (subclasses do not
        /// match), the Telerik document assembly as source and the message prefix; that one case is
        /// silently marked handled.
        /// </summary>
        private void Application_DispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
        {
            const string trapString1 = "pageNo should be greater or equal than 1 and less or equal than 1.";

            if (e.Exception.GetType() == typeof(ArgumentOutOfRangeException) &&
                string.Equals(e.Exception.Source, "Telerik.Windows.Documents.Core") &&
                (!string.IsNullOrEmpty(e.Exception.Message) && e.Exception.Message.StartsWith(trapString1)))
            {
                e.Handled = true;
                return;
            }

            // Every other unhandled exception is marked handled and shown modally in HibaWindow,
            // owned by the current MainWindow, so the application keeps running.
            HibaWindow hibaWindow = new HibaWindow { DataContext = new HibaWindowViewModel(e.Exception), SizeToContent = true, WindowStartupLocation = WindowStartupLocation.CenterOwner };
            hibaWindow.Owner = Application.Current.MainWindow;
            e.Handled = true;
            hibaWindow.ShowDialog();
        }

        #endregion Globális kivételkezelő

        #region Frissítés indítás
        /// <summary>
        /// Any exception while checking the Windows role results in false rather than being thrown.
        /// </summary>
        private static bool IsUserAdministrator()
        {
            bool isAdmin = false;
            try
            {
                var user = new WindowsPrincipal(WindowsIdentity.GetCurrent());
                isAdmin = user.IsInRole(WindowsBuiltInRole.Administrator);
            }
            catch (UnauthorizedAccessException)
            {
                isAdmin = false;
            }
            catch (Exception)
            {
                isAdmin = false;
            }

            return isAdmin;
        }

        /// <summary>
        /// Returns null when the user is not an administrator or when any step throws. On success
        /// the caller receives the started SetupHelper process.
        /// </summary>
        internal Process StartHelper(int pCode, string pSourcePath, string pTargetPath, string pTempPath)
        {            
            if (!IsUserAdministrator())
            {
                return null;
            }
            try
            {
                Process installProcess = new Process();

                // pTempPath is joined without a separator, so it must already end with one, e.g.
                // C:\Temp\ gives C:\Temp\cimiratkitolto_temp.
                string tempPath = $"{pTempPath}cimiratkitolto_temp";
                // The folder is deleted and recreated because File.Copy does not overwrite, and a
                // leftover file would make its copy throw.
                if (Directory.Exists(tempPath))
                {
                    Directory.Delete(tempPath, true);
                }
                Directory.CreateDirectory(tempPath);
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\Telerik.Windows.Zip.dll",
                    $@"{tempPath}\Telerik.Windows.Zip.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\System.Data.SqlServerCe.dll",
                    $@"{tempPath}\System.Data.SqlServerCe.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\System.Data.SqlServerCe.Entity.dll", $@"{tempPath}\System.Data.SqlServerCe.Entity.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\SQLite.Designer.dll", $@"{tempPath}\SQLite.Designer.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\SQLite.Designer.xml", $@"{tempPath}\SQLite.Designer.xml");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\SQLite.Interop.dll", $@"{tempPath}\SQLite.Interop.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\System.Data.SQLite.dll", $@"{tempPath}\System.Data.SQLite.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\System.Data.SQLite.Linq.dll", $@"{tempPath}\System.Data.SQLite.Linq.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\System.Data.SQLite.Linq.xml", $@"{tempPath}\System.Data.SQLite.Linq.xml");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\System.Data.SQLite.xml", $@"{tempPath}\System.Data.SQLite.xml");
                Directory.CreateDirectory($@"{tempPath}\x86");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\x86\sqlceca35.dll", $@"{tempPath}\x86\sqlceca35.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\x86\sqlcecompact35.dll", $@"{tempPath}\x86\sqlcecompact35.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\x86\sqlceer35EN.dll", $@"{tempPath}\x86\sqlceer35EN.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\x86\sqlceme35.dll", $@"{tempPath}\x86\sqlceme35.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\x86\sqlceqp35.dll", $@"{tempPath}\x86\sqlceqp35.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\x86\sqlcese35.dll", $@"{tempPath}\x86\sqlcese35.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\x86\sqlceoledb35.dll", $@"{tempPath}\x86\sqlceoledb35.dll");
                CopyFileIfExist($@"{Infrastructure.ApplicationInstallPath}\SetupHelper.exe", $@"{tempPath}\SetupHelper.exe");
                // SetupHelper runs from the temp copy, with the needed database and zip libraries
                // copied beside it, so it does not load them from the install folder it works on.
                installProcess.StartInfo.FileName = $@"{tempPath}\SetupHelper.exe";
                // For example, code 1, source C:\a, target C:\b and culture hu-HU give: 1 "C:\a"
                // "C:\b" "C:\Temp\cimiratkitolto_temp" hu-HU.
                installProcess.StartInfo.Arguments = $"{pCode} \"{pSourcePath}\" \"{pTargetPath}\" \"{tempPath}\" {LocalizeDictionary.Instance.Culture}";
                
                installProcess.StartInfo.WorkingDirectory = tempPath;
                // The runas verb asks the shell to start the helper elevated.
                installProcess.StartInfo.Verb = "runas";                
                installProcess.Start();
                return installProcess;
            }
            catch
            {
            }

            return null;
        }

        /// <summary>
        /// Missing source files are skipped silently; an existing target makes File.Copy throw,
        /// which StartHelper's catch turns into null.
        /// </summary>
        private void CopyFileIfExist(string source, string target)
        {
            if (File.Exists(source) == true)
            {
                File.Copy(source, target);
            }
        }
        #endregion Frissítés indítás

        #region VZ-ból származó scan esemény - globális kezelés
        /// <summary>
        /// Carries the text buffer of one scan; OnKeyboardScan raises KeyboardScan with it and does
        /// nothing when no handler is attached.
        /// </summary>
        public class KeyboardScanEventArgs : EventArgs
        {
            private readonly string _buffer = string.Empty;

            public KeyboardScanEventArgs(string pBuffer)
            {
                _buffer = pBuffer;
            }

            public string Buffer { get { return _buffer; } }
        }
        public delegate void KeyboardScanHandler(object sender, KeyboardScanEventArgs e);
        public event KeyboardScanHandler KeyboardScan;

        public void OnKeyboardScan(String pBuffer)
        {
            if (KeyboardScan != null)
                KeyboardScan(this, new KeyboardScanEventArgs(pBuffer));
        }

        #endregion VZ-ból származó scan esemény - globális kezelés

        #region FőMenü

        /// <summary>
        /// The returned count is nonzero only when automatic printing is enabled, e.g. enabled with
        /// 2 copies gives 2, disabled gives 0. A null argument loads the settings from
        /// BeallitasokManager.
        /// </summary>
        public int AutomatikusNyomtatasFeladasOsszesitoPeldany(CimiratNyomtatasBeallitas cimiratNyomtatasBeallitas = null)
        {
            int result = 0;
            CimiratNyomtatasBeallitas cimiratNyomtatasBeallitasok = cimiratNyomtatasBeallitas ?? new BeallitasokManager().GetCimiratNyomtatasBeallitas();

            if (cimiratNyomtatasBeallitasok.bAutomatikusNyomtatasOsszesito)
                result = cimiratNyomtatasBeallitasok.iFeladasOsszesitoPeldany;
            return result;
        }

        /// <summary>
        /// Same rule for the Raklapos form: its copy count is returned only when automatic printing
        /// of it is enabled, otherwise 0.
        /// </summary>
        public int AutomatikusNyomtatasRaklaposPeldany(CimiratNyomtatasBeallitas pBellitasok = null)
        {
            int result = 0;
            CimiratNyomtatasBeallitas cimiratNyomtatasBeallitasok = pBellitasok ?? new BeallitasokManager().GetCimiratNyomtatasBeallitas();

            if (cimiratNyomtatasBeallitasok.bAutomatikusNyomtatasRaklapos)
                result = cimiratNyomtatasBeallitasok.iRaklaposPeldany;
            return result;
        }

        /// <summary>
        /// Same rule for the Feladojegyzek form, using its own enable flag and copy count.
        /// </summary>
        public int AutomatikusNyomtatasJegyzekPeldany(CimiratNyomtatasBeallitas pBellitasok = null)
        {
            int result = 0;
            CimiratNyomtatasBeallitas cimiratNyomtatasBeallitasok = pBellitasok ?? new BeallitasokManager().GetCimiratNyomtatasBeallitas();

            if (cimiratNyomtatasBeallitasok.bAutomatikusNyomtatasFeladojegyzek)
                result = cimiratNyomtatasBeallitasok.iFeladojegyzekPeldany;

            return result;
        }

        /// <summary>
        /// A saved default printer is used when defaults are allowed and enabled for the given form
        /// type; otherwise the print dialog is shown. It returns null when the user cancels, and a
        /// printer that cannot be reached returns null too.
        /// </summary>
        public Drawing.PrinterSettings GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok pTipus, CimiratNyomtatasBeallitas pBellitasok = null, bool pAlapertelmezesEngedelyezve = true, short FeladojegyzekCopies = 1)
        {
            Drawing.PrinterSettings pSettings = null;
            string alapertelmezettSerializableSettings = string.Empty;
            if (pAlapertelmezesEngedelyezve)
            {
                CimiratNyomtatasBeallitas cimiratNyomtatasBeallitasok = pBellitasok ?? new BeallitasokManager().GetCimiratNyomtatasBeallitas();
                if (pTipus == CimiratNyomtatasBeallitas.NyomtatvanyTipusok.CimiratA4 && cimiratNyomtatasBeallitasok.bAlapertelmezettNyomtatoEngedelyezveCimiratA4)
                {
                    alapertelmezettSerializableSettings = cimiratNyomtatasBeallitasok.sAlapertelmezettNyomtatoCimiratA4;
                }
                else if (pTipus == CimiratNyomtatasBeallitas.NyomtatvanyTipusok.CimiratA5 && cimiratNyomtatasBeallitasok.bAlapertelmezettNyomtatoEngedelyezveCimiratA5)
                {
                    alapertelmezettSerializableSettings = cimiratNyomtatasBeallitasok.sAlapertelmezettNyomtatoCimiratA5;
                }
                else if (pTipus == CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Feladojegyzek && cimiratNyomtatasBeallitasok.bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek)
                {
                    alapertelmezettSerializableSettings = cimiratNyomtatasBeallitasok.sAlapertelmezettNyomtatoFeladojegyzek;
                }
                else if (pTipus == CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Tertiveveny && cimiratNyomtatasBeallitasok.bAlapertelmezettNyomtatoEngedelyezveTertiveveny)
                {
                    alapertelmezettSerializableSettings = cimiratNyomtatasBeallitasok.sAlapertelmezettNyomtatoTertiveveny;
                }
            }

            // The string is still empty when defaults are disabled, the form type has no enabled
            // default, or the saved value itself is empty.
            if (string.IsNullOrEmpty(alapertelmezettSerializableSettings))
            {
                var pd = new System.Windows.Forms.PrintDialog
                {
                    AllowSomePages = false,
                    AllowPrintToFile = false
                };

                bool printAgain;
                do
                {
                   printAgain = false;

                    // The copy count is preset on every pass, so a retry after a rejected printer
                    // starts again from FeladojegyzekCopies.
                    if (pTipus == CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Feladojegyzek)
                        pd.PrinterSettings.Copies = FeladojegyzekCopies;

                    // Dispatcher.Invoke runs the dialog synchronously on the UI thread, so this
                    // method can also be called from a background thread. Cancelling yields null,
                    // which ends the loop.
                    Current.Dispatcher.Invoke((System.Action)(() => pSettings = pd.ShowDialog() == System.Windows.Forms.DialogResult.OK ? pd.PrinterSettings : null));

                    // The printer name is lowered before the substring check, so the rejection
                    // ignores case; a rejected choice reopens the dialog.
                    if (pSettings != null && pSettings.PrinterName.ToLower().Contains("dopdf"))
                    {
                        MessageBox.Show(Logic.Common.Lokalizacio.Instance.GetUIString("NEM_TAMOGATOTT_NYOMTATO"), Logic.Common.Lokalizacio.Instance.GetUIString("HIBA"), MessageBoxButton.OK, MessageBoxImage.Hand);
                        printAgain = true;
                    }
                } while (printAgain);
            }
            else
            {
                pSettings = PrinterSettingsSerializer.Instance.ToPrinterSettings(alapertelmezettSerializableSettings);
                bool printerFound = false;
                do
                {
                    // Each retry queries WMI again, so the user can reconnect the printer and then
                    // choose Retry.
                    printerFound = CheckMyPrinter(pSettings.PrinterName);
                    if (!printerFound)
                    {
                        if (System.Windows.Forms.MessageBox.Show(Logic.Common.Lokalizacio.Instance.GetUIString("NYOMTATAS_HIBA"),
                                                                 Logic.Common.Lokalizacio.Instance.GetUIString("HIBA"),
                                                                 System.Windows.Forms.MessageBoxButtons.RetryCancel,
                                                                 System.Windows.Forms.MessageBoxIcon.Hand) == System.Windows.Forms.DialogResult.Cancel)
                        {
                            break;
                        }
                    }

                }
                while (!printerFound);
                // Reached with printerFound false only through Cancel, and the deserialized
                // settings are then discarded.
                if (!printerFound)
                {
                    pSettings = null;
                }
            }

            return pSettings;
        }

        /// <summary>
        /// Performs WMI search to determine printer state
        /// </summary>
        /// <returns>true if the printer is connected, false otherwise</returns>
        private bool CheckMyPrinter(string printerToCheck)
        {
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(
                @"SELECT * FROM   Win32_Printer");

            bool printerFound = false;

            foreach (ManagementObject printer in searcher.Get())
            {
                if (printer["Name"].ToString().ToLower().Equals(printerToCheck.ToLower()))
                {
                    printerFound = true;
                    if (!printer["WorkOffline"].ToString().ToLower().Equals("false"))
                        printerFound = false;

                    int i = int.Parse(printer["DetectedErrorState"].ToString());
                    if ((i > 0) && (i != 3) && (i != 5) && (i != 2))
                        printerFound = false;

                    i = int.Parse(printer["ExtendedDetectedErrorState"].ToString());
                    if ((i > 0) && (i != 3) && (i != 5) && (i != 2))
                        printerFound = false;

                    if (printer["PrinterState"].ToString().ToLower().Equals("offline"))
                        printerFound = false;

                    break;  //Ha nem kell több nyomtató ellenőrzése
                }
            }

            return printerFound;
        }

        #endregion FőMenü

        /// <summary>
        /// Runs before the session starts and before IS_MULTI_USER is read, because both depend on
        /// Global.dat in the adatbazisok folder under the install path.
        /// </summary>
        private void GlobalDbEllenorzes()
        {

            string dbFolder = $@"{Infrastructure.ApplicationInstallPath}\adatbazisok";
            if (!Directory.Exists(dbFolder)) Directory.CreateDirectory(dbFolder);
            if (File.Exists($@"{dbFolder}\Global.dat") == false)
            {
                new AdatbazisManager().CreateNewGlobalDatabase($@"{dbFolder}\Global.dat");
            }
        }

        /// <summary>
        /// When the lock cannot be acquired, the lock message is shown as a non-blocking alert and
        /// false is returned; a true result leaves the caller holding the lock.
        /// </summary>
        public bool TryAquireLock(ILock pLock)
        {
            if (!pLock.aquire())
            {
                var dialogServiceParameters = new DialogParameters
                {
                    Content = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FUNKCIO_LOCKOLT")
                };
                Current.SharedDialogService.ShowWindow(dialogServiceParameters, DialogWindowType.Alert, o => { });
               
                return false;
            }

            return true;
        }
    }
}
