/*
 * Runs one maintenance job chosen by Application.Mode: restoring a backup, deleting database
 * files, launching an update installer, checking .dat databases, or making a backup. The first
 * three jobs wait until no process with the main program's name prefix is running. Long work runs
 * on a BackgroundWorker held in the shared _worker field, and its ProgressChanged handlers update
 * prgAllapot and the labels on the UI thread. In Biztositas mode a finished backup chains
 * Win32CikMigracio and then WpfMigracio. Finished jobs end the process through
 * Application.Shutdown, with an exit code the caller can read.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using System.Windows;
using System.Windows.Threading;
using System.Diagnostics;
using Microsoft.Win32;
using Telerik.Windows.Zip;
using System.Threading.Tasks;
using System.Security.AccessControl;
using System.Collections.Generic;
using System.Linq;

namespace SetupHelper
{
    // Inside the namespace, so that Application means App.Application rather than System.Windows.Application.
    using static App;

    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Uninstall key of the installed program. Init reads InstallLocation from it, and
        /// NyitottJegyzekEllenorzes reads the setup's app path value.
        /// </summary>
        private const string _applicationRegKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\Cimiratkitolto_is1";
        /// <summary>
        /// Stays null when Init finds no uninstall key. Biztositas mode appends "adatbazisok"
        /// straight after this value, so those checks only match when the stored location ends with
        /// a backslash.
        /// </summary>
        private string _regInstallLocation = null;

        /// <summary>
        /// Set only when the user picks a folder in the older-database branch of Biztositas mode.
        /// When it is non-empty, Win32CikMigracio reads backups from here instead of the temp
        /// backup folder.
        /// </summary>
        private string _selectedWin32BackUpPath = string.Empty;

        /// <summary>
        /// Every job replaces this field with a fresh worker before wiring its handlers.
        /// Migracio_7_13_1_25 reports through whatever instance is current, so only one job may run
        /// at a time.
        /// </summary>
        private BackgroundWorker _worker = null;

        public MainWindow()
        {
            InitializeComponent();
            lblMuvelet.Text = ResxManager.Instance.GetString(16);
            // The button's visibility comes from the XAML: when it is shown, work waits for
            // button1_Click; otherwise it starts during construction.
            if (button1.Visibility != Visibility.Visible)
            {
                Init();
            }
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // Closing the window by hand ends the process with exit code 1, while finished jobs
            // shut down with 0.
            System.Windows.Application.Current.Shutdown(1);
        }

        /// <summary>
        /// Starts InputPath as an installer with unattended setup switches, passing OutputPath as
        /// the target directory and the selected language. It does not wait for the installer;
        /// BiztonsagiMasolatCompleted then shuts the helper down with code 0 in this mode. It
        /// always returns true.
        /// </summary>
        private bool SzoftverFrissites()
        {
            var result = true;
            if (Application.Mode == ApplicationMode.SzoftverFrissites)
            {
                var process = new Process()
                {
                    StartInfo =  new ProcessStartInfo
                    {
                        FileName = string.Format("{0}", Application.InputPath),
                        Arguments = $"/SP- /NOCANCEL /NORESTART /LOG /DIR=expand:{"\""+Application.OutputPath+"\""} /LANG={Application.SelectedLanguage}",
                        WorkingDirectory = Path.GetDirectoryName(Application.InputPath)
                    }
                };
                process.Start();
                BiztonsagiMasolatCompleted();
            }
            return result;
        }

        /// <summary>
        /// Only called from ProgressChanged handlers, so the bar is always touched on the UI
        /// thread.
        /// </summary>
        private void SetProgressBarCounter(int pStep)
        {
            prgAllapot.Value += pStep;
        }

        /// <summary>
        /// Runs the Global.dat migration on a worker when InputPath\adatbazisok\Global.dat exists;
        /// otherwise it returns without starting anything.
        /// </summary>
        private void WpfMigracio()
        {
            var sourceDatabasePath = $"{Application.InputPath}\\adatbazisok";
            var globalDbPath = Path.Combine(sourceDatabasePath, "Global.dat");

            if (!File.Exists(globalDbPath))
            {
                return;
            }

            try
            {
                _worker = new BackgroundWorker() { WorkerReportsProgress = true };
                _worker.DoWork += (a, e) =>
                {
                    try
                    {
                        // Errors are caught here on the worker thread, so RunWorkerCompleted still
                        // shuts down with code 0 after a failed migration.
                        Migracio_7_13_1_25(globalDbPath);
                    }
                    catch (Exception ex)
                    {
                        // DoWork runs on a thread-pool thread, so the message box is marshalled to
                        // the UI thread through the Dispatcher.
                        Dispatcher.Invoke(() =>
                        {
                            MessageBox.Show(ex.Message);
                        });
                    }
                };

                _worker.RunWorkerCompleted += (a, e) =>
                {
                    System.Windows.Application.Current.Shutdown(0);
                };

                _worker.ProgressChanged += (s, args) =>
                {
                    // Progress protocol used by both migrations: -2 resets the bar and takes
                    // UserState as the new maximum, -1 shows the UserState string in lblMuvelet,
                    // and any other value advances the bar by one.
                    if (args.ProgressPercentage == -2)
                    {
                        prgAllapot.Value = 0;
                        prgAllapot.Maximum = (int)args.UserState;
                    }
                    else if (args.ProgressPercentage == -1)
                    {
                        lblMuvelet.Text = (string)args.UserState;
                    }
                    else
                    {
                        SetProgressBarCounter(1);
                    }

                    lblStatus.Text = ResxManager.Instance.GetString(16);
                };
                // RunWorkerAsync throws if the worker is already busy; the catch below shows that
                // message.
                _worker.RunWorkerAsync();
            }
            catch (Exception EX)
            {
                Dispatcher.Invoke(() =>
                {
                    MessageBox.Show(EX.Message);
                });
            }
            
        }

        /// <summary>
        /// Sets the bar maximum to 2, then reports one step before and one after UjVerzioMigracio,
        /// so the bar reads 2 of 2 on success and stays at 1 if the migration throws.
        /// </summary>
        private void Migracio_7_13_1_25(string globalDbFilePath)
        {
            _worker.ReportProgress(-2, 2); // progresBar.Maximum = 2
            _worker.ReportProgress(1, 1);
            var manager = new DatabaseManager();
            manager.UjVerzioMigracio(globalDbFilePath);
            _worker.ReportProgress(2, 1); 
        }

        private void Win32CikMigracio(Action next)
        {
            // Backup root is the user-chosen folder if one was set, else
            // TempPath\Cimiratkitolto_backup; databases are read from its adatbazisok subfolder.
            var backupDatabasePath = $@"{(!string.IsNullOrEmpty(_selectedWin32BackUpPath) ? _selectedWin32BackUpPath : $@"{Application.TempPath}\Cimiratkitolto_backup")}\adatbazisok";
            var databasePath = $@"{Application.InputPath}\adatbazisok";

            try
            {

                _worker = new BackgroundWorker() { WorkerReportsProgress = true };
                _worker.DoWork += (a, e) =>
                {
                    // Extraction runs first, and every failure inside it is swallowed, so database
                    // work proceeds even without the tools.
                    TempToolsKonyvtarKicsomagolasa();

                    var defaultConfigDbPath = Path.Combine(backupDatabasePath, "euv_settings.sdf");

                    // Without a settings database in the backup, nothing is migrated, but the
                    // completed handler still calls next.
                    if (File.Exists(defaultConfigDbPath))
                    {
                        DatabaseManager dbManager = new DatabaseManager();
                        try
                        {
                            // The live database folder is removed recursively before migrating
                            // from the backup; a failure here is shown and the loop still runs.
                            Directory.Delete(databasePath, true);
                        }
                        catch (Exception ex)
                        {
                            Dispatcher.Invoke(() =>
                            {
                                MessageBox.Show(ex.Message);
                            });
                        }

                        var databaseDirectoryInfo = new DirectoryInfo(backupDatabasePath);

                        foreach (FileInfo dbFile in databaseDirectoryInfo.GetFiles("*.sdf", System.IO.SearchOption.TopDirectoryOnly))
                        {
                            // Names are compared after ToLower, so "EUV_Settings.SDF" is excluded
                            // as well.
                            if (!dbFile.Name.ToLower().Equals("euv_settings.sdf") && !dbFile.Name.ToLower().Equals("global.dat"))
                            {
                                // Only files DetermineVersion reports as SQL CE 3.5 are migrated,
                                // each together with the settings database; other versions are
                                // only reported.
                                if (dbManager.DetermineVersion(dbFile.FullName) == DatabaseManager.SQLCEVersion.SQLCE35)
                                {
                                    dbManager.LokalisAdatbazisMigrialas(dbFile, new FileInfo(defaultConfigDbPath));
                                }
                            }

                            // Reported for every top-level .sdf, migrated or not. These -1 reports
                            // change the label but never move the bar.
                            _worker.ReportProgress(-1, dbFile.Name);
                        }

                        // The global migration uses only the settings database and runs after all
                        // local files are done.
                        dbManager.GlobalisAdatbazisMigrialasa(new FileInfo(defaultConfigDbPath));
                    }
                };

                _worker.RunWorkerCompleted += (a, e) =>
                {
                    // With no continuation the process ends here. From BiztonsagiMasolatCompleted,
                    // next is WpfMigracio, which starts a new worker in _worker.
                    if (next == null)
                    {
                        System.Windows.Application.Current.Shutdown(0);
                        return;
                    }

                    next();
                };

                _worker.ProgressChanged += (s, args) =>
                {
                    if (args.ProgressPercentage == -2)
                    {
                        prgAllapot.Value = 0;
                        prgAllapot.Maximum = (int)args.UserState;
                    }
                    else if (args.ProgressPercentage == -1)
                    {
                        lblMuvelet.Text = (string)args.UserState;
                    }
                    else
                    {
                        SetProgressBarCounter(1);
                    }

                    lblStatus.Text = ResxManager.Instance.GetString(7);
                };
                _worker.RunWorkerAsync();
            }
            catch (Exception EX)
            {
                Dispatcher.Invoke(() =>
                {
                    MessageBox.Show(EX.Message);
                });
            }
            
        }

        /// <summary>
        /// Unpacks TempTools.zip, resolved against the current working directory, into TempPath and
        /// recreates subfolders. Example: entry "a/b/c.txt" gives index 3 and subfolder "a\b",
        /// creates TempPath\a\b, and writes TempPath\a/b/c.txt, since Windows accepts mixed
        /// separators. Any exception, including a missing archive, is swallowed.
        /// </summary>
        private void TempToolsKonyvtarKicsomagolasa()
        {
            try
            {
                using (Stream stream = File.Open("TempTools.zip", FileMode.Open))
                {
                    using (ZipArchive zipArchive = new ZipArchive(stream))
                    {
                        foreach (ZipArchiveEntry entry in zipArchive.Entries)
                        {
                            var index = entry.FullName.LastIndexOf('/');
                            string subfolder = string.Empty;
                            // Index -1 (a root entry such as "x.dll") and index 0 leave subfolder
                            // empty, so no directory is created.
                            if (index > 0)
                            {
                                subfolder = entry.FullName.Substring(0, index);
                                subfolder = subfolder.Replace('/', '\\');

                            }

                            if (!string.IsNullOrEmpty(subfolder))
                            {
                                if (!Directory.Exists($"{Application.TempPath}\\{subfolder}"))
                                {
                                    Directory.CreateDirectory($"{Application.TempPath}\\{subfolder}");
                                }
                            }

                            using (Stream s = entry.Open())
                            {
                                // Zero-length entries, such as directory entries, produce no file.
                                if (s.Length > 0)
                                {
                                    using (FileStream outStream = new FileStream($"{Application.TempPath}\\{entry.FullName}", FileMode.OpenOrCreate, FileAccess.ReadWrite))
                                    {
                                        s.CopyTo(outStream);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch
            { }
        }

        private void button1_Click(object sender, RoutedEventArgs e)
        {
            Init();
        }

        /// <summary>
        /// Polls every 500 ms on the UI thread with a DispatcherTimer and runs action once, on the
        /// UI thread, after the first tick that finds no matching process. If such a process never
        /// exits, polling continues indefinitely.
        /// </summary>
        private void WaitForCimiratkitoltoExitAndDoTheActionAsync(Action action)
        {
            lblStatus.Text = ResxManager.Instance.GetString(11); 
            var testTick = new DispatcherTimer();
            testTick.Interval = new TimeSpan(0, 0, 0, 0, 500);
            testTick.Tick += (o, args) =>
            {
                if (!CheckRunningCimiratkitolto())
                {
                    testTick.Stop();
                    action();
                }
            };

            testTick.Start();
        }

        private void Init()
        {
            try
            {
                // OpenSubKey uses the process's own registry view. If the key is missing there,
                // the explicit 64-bit view is tried next, and errors from that attempt are
                // ignored.
                var key = Registry.LocalMachine.OpenSubKey(_applicationRegKey);
                if (key == null)
                {
                    try
                    {
                        key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64).OpenSubKey(_applicationRegKey, false);
                    }
                    catch
                    {
                    }
                }

                if (key != null)
                {
                    _regInstallLocation = (string)key.GetValue("InstallLocation");
                }

                lblStatus.Text = "";
                // Only ApplicationException is caught around this dispatch; any other exception
                // propagates to the caller.
                switch (Application.Mode)
                {
                    case ApplicationMode.Visszaallitas:
                        lblMuvelet.Text = ResxManager.Instance.GetString(8);
                        WaitForCimiratkitoltoExitAndDoTheActionAsync(() => { BiztonsagiMasolatVisszaallitasa(); });
                        break;

                    case ApplicationMode.AdatbazisTorles:
                        lblMuvelet.Text = ResxManager.Instance.GetString(15);
                        WaitForCimiratkitoltoExitAndDoTheActionAsync(() => { AdatbazisTorlese(); });
                        break;

                    case App.ApplicationMode.SzoftverFrissites:
                        lblMuvelet.Text = ResxManager.Instance.GetString(10);
                        WaitForCimiratkitoltoExitAndDoTheActionAsync(() => { SzoftverFrissites(); });
                        break;

                    case ApplicationMode.NyitottJegyzekEllenorzes:
                        NyitottJegyzekEllenorzes();
                        break;
                    // Covers BiztonsagiMentes, Biztositas and any other mode.
                    // BiztonsagiMasolatKesszitese starts work only for the first two.
                    default:
                        BiztonsagiMasolatKesszitese();
                        break;
                }
            }
            catch (ApplicationException ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        private bool CheckRunningCimiratkitolto()
        {
            // Matches by name prefix and skips names containing ".vshost", the Visual Studio
            // hosting process.
            return Process.GetProcesses().Any(a => a.ProcessName.StartsWith("Cimiratkitolto") && !a.ProcessName.Contains(".vshost"));
        }

        /// <summary>
        /// The database folder comes from InputPath when given; otherwise it comes from the setup's
        /// app path in the registry view matching the OS bitness. A missing key or value throws and
        /// is swallowed by the catch below.
        /// </summary>
        private void NyitottJegyzekEllenorzes()
        {
            try
            {
                string databaseFolderPath;
                if (string.IsNullOrEmpty(App.Application.InputPath))
                {
                    var newKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32);
                    var key = newKey.OpenSubKey(_applicationRegKey, RegistryKeyPermissionCheck.ReadSubTree, RegistryRights.ExecuteKey);
                    databaseFolderPath = key.GetValue(@"Inno Setup: App Path").ToString() + @"\adatbazisok";
                    key.Close();
                    newKey.Close();
                }
                else
                {
                    databaseFolderPath = App.Application.InputPath + @"\adatbazisok";
                }

                if (Directory.Exists(databaseFolderPath))
                {
                    var dbFiles = Directory.GetFiles(databaseFolderPath, "*.dat").ToList();
                    
                    foreach(var fileName in dbFiles)
                    {
                        // A file reporting true requests shutdown with code 1, and the loop goes
                        // on to the remaining files.
                        if (DatabaseManager.HasNyitottJegyzek(fileName))
                        {
                            System.Windows.Application.Current.Shutdown(1);
                        }
                    }
                }
                
            }
            catch
            {
            }

            // Reached after the loop and after any swallowed exception.
            System.Windows.Application.Current.Shutdown(0);
        }

        private bool BiztonsagiMasolatKesszitese()
        {
            prgAllapot.Value = 0;
            // Bar sized at two steps per file under InputPath, recursively; for example 150 files
            // give a maximum of 300.
            prgAllapot.Maximum = new DirectoryInfo(Application.InputPath).GetFiles("*.*", SearchOption.AllDirectories).Count() * 2;

            if (Application.Mode == ApplicationMode.BiztonsagiMentes)
            {
                // Any previous temp backup is deleted and the folder recreated empty, so the new
                // backup starts clean.
                var backUpLocation = $"{Application.TempPath}\\Cimiratkitolto_backup";

                if (Directory.Exists(backUpLocation))
                {
                    Directory.Delete(backUpLocation, true);
                }

                Directory.CreateDirectory(backUpLocation);
                _worker = new BackgroundWorker() { WorkerReportsProgress = true };

                // The worker is handed to BackUpManager so it can report FileCopyState progress
                // with a FileInfo as UserState.
                var backUpManager = new BackUpManager(Application.InputPath, Application.OutputPath, backUpLocation, _worker);

                _worker.DoWork += (s, args) =>
                {
                    backUpManager.CreateBackUp(true);
                    args.Result = true;
                };

                _worker.RunWorkerCompleted += (s, args) =>
                {
                    if ((bool)args.Result)
                    {
                        BiztonsagiMasolatCompleted();
                    }
                };

                _worker.ProgressChanged += (s, args) =>
                {
                    if (args.ProgressPercentage == (int)FileCopyState.Fogadas)
                    {
                        lblStatus.Text = $"{ResxManager.Instance.GetString(5)}: {(args.UserState as FileInfo).Name}";
                    }
                    else if (args.ProgressPercentage == (int)FileCopyState.Visszaallitas)
                    {
                        lblStatus.Text = $"{ResxManager.Instance.GetString(13)}: {(args.UserState as FileInfo).Name}";
                    }

                    SetProgressBarCounter(1);
                };

                _worker.RunWorkerAsync();
            }
            else if (Application.Mode == ApplicationMode.Biztositas)
            {
                BackUpManager backUpManager = null;
                _worker = new BackgroundWorker() { WorkerReportsProgress = true };

                // With no install location from Init, Biztositas mode starts no worker at all.
                if (!string.IsNullOrEmpty(_regInstallLocation))
                {
                    // Global.dat marks the newer database layout: the backup goes to USER\BACKUP
                    // under the install location, and the copy in temp is also used.
                    if (File.Exists($"{_regInstallLocation}adatbazisok\\Global.dat"))
                    {
                        var location = $"{Application.TempPath}\\Cimiratkitolto_backup";
                        backUpManager = new BackUpManager(this._regInstallLocation, $@"{_regInstallLocation}\USER\BACKUP", location, _worker);

                        _worker.DoWork += (s, args) =>
                        {
                            backUpManager.CreateBackUp(true);
                            args.Result = true;
                        };
                    }
                    else if (File.Exists($"{_regInstallLocation}adatbazisok\\euv_settings.sdf"))
                    {
                        if (prgAllapot.Maximum > 0)
                        {
                            // Halves the two-per-file estimate, for example from 300 to 150.
                            prgAllapot.Maximum = prgAllapot.Maximum / 2;
                        }
                        
                        if (MessageBox.Show($@"{string.Format(ResxManager.Instance.GetString(0), "\n\r")}", ResxManager.Instance.GetString(2), MessageBoxButton.OKCancel, MessageBoxImage.Warning) == MessageBoxResult.OK)
                        {
                            var folderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();

                            if (folderBrowserDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                            {
                                // Brings this window back to the front after the Forms folder
                                // dialog closes.
                                this.Topmost = true;
                                this.Focus();
                                var location = $@"{Application.TempPath}\Cimiratkitolto_backup";
                                // The folder name gets a short-date suffix formatted by the
                                // current culture. This path is kept for Win32CikMigracio.
                                _selectedWin32BackUpPath = $@"{folderBrowserDialog.SelectedPath}\Cimiratkitolto_{DateTime.Now.ToShortDateString()}";
                                backUpManager = new BackUpManager(this._regInstallLocation, _selectedWin32BackUpPath, location, _worker);
                                _worker.DoWork += (s, args) =>
                                {
                                    // Passes false here, unlike the other backup paths, which pass
                                    // true.
                                    backUpManager.CreateBackUp(false);
                                    args.Result = true;
                                };
                            }
                        }
                    }
                    else
                    {
                        System.Windows.Application.Current.Shutdown(0);
                    }

                    _worker.RunWorkerCompleted += (s, args) =>
                    {
                        // If either dialog is cancelled, no DoWork handler is attached. The worker
                        // still runs, Result stays null, and BiztonsagiMasolatCompleted is
                        // skipped.
                        if (args.Result != null)
                        {
                            if ((bool)args.Result)
                            {
                                BiztonsagiMasolatCompleted();
                            }
                        }
                    };

                    _worker.ProgressChanged += (s, args) =>
                    {
                        // UserState may not be a FileInfo here, so the cast is checked; the bar
                        // still advances for every report.
                        var item = args.UserState as FileInfo;
                        if (item != null)
                        {

                            if (args.ProgressPercentage == (int)FileCopyState.Fogadas)
                            {
                                lblStatus.Text = $"{ResxManager.Instance.GetString(5)}: {item.Name}";
                            }
                            else if (args.ProgressPercentage == (int)FileCopyState.Visszaallitas)
                            {
                                lblStatus.Text = $"{ResxManager.Instance.GetString(13)}: {item.Name}";
                            }
                        }

                        SetProgressBarCounter(1);
                    };

                    _worker.RunWorkerAsync();

                }
            }

            return true;
        }

        /// <summary>
        /// Deletes InputPath and OutputPath only if they are existing files, not directories, on a
        /// thread-pool task. ContinueWith runs even when a delete throws, so shutdown with code 0
        /// happens either way. Returns false without doing anything in other modes.
        /// </summary>
        private bool AdatbazisTorlese()
        {
            if (Application.Mode != ApplicationMode.AdatbazisTorles)
            {
                return false;
            }

            Task.Factory.StartNew(() =>
            {
                var inputPath = Application.InputPath;
                if (File.Exists(inputPath))
                {
                    File.Delete(inputPath);
                }

                inputPath = Application.OutputPath;
                if (File.Exists(inputPath))
                {
                    File.Delete(inputPath);
                }
            }).ContinueWith(t =>
            {
                System.Windows.Application.Current.Shutdown(0);
            }, TaskScheduler.FromCurrentSynchronizationContext());

            return true;
        }

        private bool BiztonsagiMasolatVisszaallitasa()
        {
            prgAllapot.Value = 0;
            // Same two-steps-per-file sizing as the backup.
            prgAllapot.Maximum = new DirectoryInfo(Application.InputPath).GetFiles("*.*", SearchOption.AllDirectories).Count() * 2;
            _worker = new BackgroundWorker();
            _worker.WorkerReportsProgress = true;
            _worker.DoWork += (s, args) =>
            {
                string location = $"{Application.TempPath}\\Cimiratkitolto_backup";
                // Built inside DoWork, so the restore itself runs entirely on the worker thread.
                var backUpManager = new BackUpManager(Application.InputPath, Application.OutputPath, location, _worker);

                if (Application.Mode == ApplicationMode.Visszaallitas)
                {
                    backUpManager.Restore();
                }

                args.Result = true;
            };
            _worker.RunWorkerCompleted += (s, args) =>
            {
                try
                {
                    if (args.Result != null)
                    {
                        // Reading args.Result rethrows a DoWork failure wrapped in a
                        // TargetInvocationException. That is why the catch also shows the inner
                        // exception's message and stack trace.
                        if ((bool)args.Result)
                        {
                            MessageBox.Show($"{ResxManager.Instance.GetString(1)}", ResxManager.Instance.GetString(3), MessageBoxButton.OK, MessageBoxImage.Information);
                            // On success the restored program is started from InputPath before the
                            // helper exits with code 0.
                            var appPath = $"{Application.InputPath}\\Cimiratkitolto.exe";
                            var process = new Process()
                            {
                                StartInfo = new ProcessStartInfo
                                {
                                    FileName = $"{appPath}",
                                    WorkingDirectory = Application.InputPath
                                }
                            };

                            process.Start();
                            System.Windows.Application.Current.Shutdown(0);
                        }
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show($"{ResxManager.Instance.GetString(4)}{ex.Message}");
                    if (ex.InnerException != null)
                    {
                        MessageBox.Show($"{ResxManager.Instance.GetString(4)}{ex.InnerException.Message}{ex.InnerException.StackTrace}");
                    }

                }
            };
            _worker.ProgressChanged += (s, args) =>
            {
                if (args.ProgressPercentage == (int)FileCopyState.Fogadas)
                {
                    // Fogadas reports carry a FileInfo, while Biztositas reports carry a plain
                    // string; other states only move the bar.
                    lblStatus.Text = $"{ResxManager.Instance.GetString(5)}:\n\r {(args.UserState as FileInfo).Name}";
                }
                else if (args.ProgressPercentage == (int)FileCopyState.Biztositas)
                {
                    lblStatus.Text = $"{ResxManager.Instance.GetString(6)}: \n\r {(string)args.UserState}";
                }

                SetProgressBarCounter(1);
            };
            _worker.RunWorkerAsync();
            return true;
        }

        /// <summary>
        /// In Biztositas mode Win32CikMigracio runs first, and WpfMigracio is passed as its
        /// continuation, so it starts only after the first worker completes. Every other mode shuts
        /// down with code 0 here.
        /// </summary>
        private void BiztonsagiMasolatCompleted()
        {
            if (Application.Mode == ApplicationMode.Biztositas)
            {
                Win32CikMigracio(WpfMigracio);
            }
            else
            {
                System.Windows.Application.Current.Shutdown(0);
            }
        }
    }
}
