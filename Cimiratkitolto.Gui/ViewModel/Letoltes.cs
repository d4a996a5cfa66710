/*
 * Presents one DownloadTask to the UI: it turns the task's type into a localized name, its state
 * into a localized status text plus three flags, and copies its progress percentage. The
 * constructor reads the task's current values, then subscribes to StateChanged and
 * ProgressChanged; those handlers move each update onto the UI dispatcher. When the task raises
 * Disposing, both handlers are detached. The flags drive the two commands: Abort is enabled while
 * the task is in progress, and Install only once it has completed. Install then either restarts
 * the application for a software update or loads the downloaded file through UgyfelFajlManager.
 */
using System;
using System.Configuration;
using System.Windows;
using System.Windows.Input;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Download;
using Cimiratkitolto.Logic.UgyfelFajl;
using Telerik.Windows.Controls;
using Application = System.Windows.Application;

namespace Cimiratkitolto.Gui.ViewModel
{
    public class Letoltes : ViewModelBase
    {
        /// <summary>
        /// Set only by the task constructor; every displayed value is read from this task.
        /// </summary>
        private readonly DownloadTask _task;

        private ICommand _abortCommand;
        private bool _folyamatban;
        private ICommand _installCommand;
        private bool _isindeterminate;
        private string _letoltesAllapot;
        private string _letoltesNev;
        private int _letoltesProgress;
        private bool _telepitheto;

        public Letoltes()
            : base(false)
        {
        }

        public Letoltes(DownloadTask task)
            : base(false)
        {
            _task = task;

            // Copied once here so the bar shows the task's current percentage before any
            // ProgressChanged event arrives.
            LetoltesProgress = _task.ProgressPercent;

            // A type value not listed here leaves LetoltesNev null.
            switch (_task.Type)
            {
                case DownloadType.Full:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_FULL");
                    break;
                case DownloadType.GlobalCimadatok:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_CIMADATOK");
                    break;
                case DownloadType.GlobalIranyitoszamok:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_IRANYITOSZAMOK");
                    break;
                case DownloadType.GlobalJellegek:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_JELLEGEK");
                    break;
                case DownloadType.GlobalKozteruletek:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_KOZTERULETEK");
                    break;
                case DownloadType.GlobalKorzetszamok:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_KORZETSZAMOK");
                    break;
                case DownloadType.GlobalIdoablakok:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_IDOABLAKOK");
                    break;
                case DownloadType.GlobalHulladekok:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_HULLADEKOK");
                    break;
                case DownloadType.GlobalOrszagok:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_ORSZAGOK");
                    break;
                case DownloadType.GlobalValutak:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_VALUTAK");
                    break;
                case DownloadType.LocalTorzs:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_UGYFEL");
                    break;
                case DownloadType.SoftwareUpdate:
                    LetoltesNev = Lokalizacio.Instance.GetUIString("LETOLTES_SZOFTVER");
                    break;
            }

            // Runs before the handlers are attached, so the status and flags are correct at once
            // even if the task never changes state again.
            UpdateState();

            // These subscriptions last until the task raises Disposing.
            _task.StateChanged += _task_StateChanged;
            _task.ProgressChanged += _task_ProgressChanged;
            _task.Disposing += _task_Disposing;
        }

        public DownloadTask Task
        {
            get { return _task; }
        }

        /// <summary>
        /// This and the other properties below raise PropertyChanged only when the value really
        /// differs, so repeated identical updates cause no rebinding.
        /// </summary>
        public string LetoltesNev
        {
            get { return _letoltesNev; }
            set
            {
                if (_letoltesNev != value)
                {
                    _letoltesNev = value;
                    OnPropertyChanged("LetoltesNev");
                }
            }
        }

        public string LetoltesAllapot
        {
            get { return _letoltesAllapot; }
            set
            {
                if (_letoltesAllapot != value)
                {
                    _letoltesAllapot = value;
                    OnPropertyChanged("LetoltesAllapot");
                }
            }
        }

        public int LetoltesProgress
        {
            get { return _letoltesProgress; }
            set
            {
                if (_letoltesProgress != value)
                {
                    _letoltesProgress = value;
                    OnPropertyChanged("LetoltesProgress");
                }
            }
        }

        /// <summary>
        /// True in NotStarted, Waiting and Downloading; CanAbort returns this value.
        /// </summary>
        public bool IsFolyamatban
        {
            get { return _folyamatban; }
            set
            {
                if (_folyamatban != value)
                {
                    _folyamatban = value;
                    OnPropertyChanged("IsFolyamatban");
                }
            }
        }

        /// <summary>
        /// True only in the Completed state; CanInstall returns this value.
        /// </summary>
        public bool IsTelepitheto
        {
            get { return _telepitheto; }
            set
            {
                if (_telepitheto != value)
                {
                    _telepitheto = value;
                    OnPropertyChanged("IsTelepitheto");
                }
            }
        }

        /// <summary>
        /// True in NotStarted and Waiting, where the task has no meaningful percentage to show yet.
        /// </summary>
        public bool IsIndeterminate
        {
            get { return _isindeterminate; }
            set
            {
                if (_isindeterminate != value)
                {
                    _isindeterminate = value;
                    OnPropertyChanged("IsIndeterminate");
                }
            }
        }

        /// <summary>
        /// Created on first access and cached, so every binding gets the same command instance.
        /// </summary>
        public ICommand AbortCommand
        {
            get { return _abortCommand ?? (_abortCommand = new RelayCommand(Abort, CanAbort)); }
        }

        public ICommand InstallCommand
        {
            get { return _installCommand ?? (_installCommand = new RelayCommand(Install, CanInstall)); }
        }

        /// <summary>
        /// Detaches the state and progress handlers so the task stops calling into this view model
        /// once it is disposed.
        /// </summary>
        private void _task_Disposing(object sender, EventArgs e)
        {
            _task.StateChanged -= _task_StateChanged;
            _task.ProgressChanged -= _task_ProgressChanged;
        }

        private void _task_ProgressChanged(object sender, EventArgs e)
        {
            // Dispatcher.Invoke runs the assignment on the UI thread and blocks the raising thread
            // until it finishes, so bound properties change only on the UI thread.
            Application.Current.Dispatcher.Invoke(() => { LetoltesProgress = _task.ProgressPercent; });
        }

        private void _task_StateChanged(object sender, EventArgs e)
        {
            Application.Current.Dispatcher.Invoke(UpdateState);
        }

        /// <summary>
        /// Each state sets all three flags together, so no flag is left over from the previous
        /// state; for example, Completed gives IsFolyamatban false, IsTelepitheto true and
        /// IsIndeterminate false.
        /// </summary>
        private void UpdateState()
        {
            string allapot = null;

            switch (_task.State)
            {
                case DownloadState.Cancelled:
                    allapot = "MEGSZAKITVA";
                    IsFolyamatban = false;
                    IsTelepitheto = false;
                    IsIndeterminate = false;
                    break;
                case DownloadState.Completed:
                    allapot = "BEFEJEZVE";
                    IsFolyamatban = false;
                    IsTelepitheto = true;
                    IsIndeterminate = false;
                    break;
                case DownloadState.Downloading:
                    allapot = "FOLYAMATBAN";
                    IsFolyamatban = true;
                    IsTelepitheto = false;
                    IsIndeterminate = false;
                    break;
                case DownloadState.Error:
                    allapot = "HIBA";
                    IsFolyamatban = false;
                    IsTelepitheto = false;
                    IsIndeterminate = false;
                    break;
                case DownloadState.NotStarted:
                    allapot = "INICIALIZALAS";
                    IsFolyamatban = true;
                    IsTelepitheto = false;
                    IsIndeterminate = true;
                    break;
                case DownloadState.Waiting:
                    allapot = "VARAKOZAS_FAJLRA";
                    IsFolyamatban = true;
                    IsTelepitheto = false;
                    IsIndeterminate = true;
                    break;
            }

            // The key chosen above is resolved through Lokalizacio, so the status text follows the
            // current UI language.
            LetoltesAllapot = Lokalizacio.Instance.GetUIString(allapot);
        }

        private void Abort()
        {
            // The view model does not change its flags here; they change when the task reports the
            // new state through StateChanged.
            _task.Cancel();
        }

        private bool CanAbort()
        {
            return IsFolyamatban;
        }

        private void Install()
        {
	        // The settings are parsed before the switch and on every call. A missing key gives
	        // false or 0, while text that cannot be parsed throws, even for types that never use
	        // these values.
	        var isOnlineMode = Convert.ToBoolean(ConfigurationManager.AppSettings["OnLineMode"]);
	        var maxElteresInOnline = Convert.ToInt32(ConfigurationManager.AppSettings["RagszamBetoltMaxElteresNap"]);
	        var maxElteresInOffline = Convert.ToInt32(ConfigurationManager.AppSettings["RagszamBetoltOfflineMaxElteresNap"]);


			switch (_task.Type)
            {
                case DownloadType.SoftwareUpdate:
                {
                    // Stays null unless the dialog's Closed callback runs and stores its
                    // DialogResult.
                    bool? accepted = null;

                    var parameters = new DialogParameters
                    {
                        CancelButtonContent = Lokalizacio.Instance.GetUIString("MEGSEM").ToUpper(),
                        OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN").ToUpper(),
                        Header = Lokalizacio.Instance.GetUIString("MEGEROSITES"),
                        Content = Lokalizacio.Instance.GetUIString("SZOFTVER_FRISSITES_MEGEROSITES"),
                        Closed = (s, e) => accepted = e.DialogResult
                    };

                    MainWindow.Confirm(parameters);

                    // Both null (no result) and false mean the update is declined, and the
                    // application keeps running.
                    if (accepted ?? false)
                    {
                        // Starts a new process from the application's own executable before
                        // shutting down the current one, so the new instance takes over.
                        System.Diagnostics.Process.Start(Application.ResourceAssembly.Location);

                        Application.Current.Shutdown();
                    }

                    break;
                }
                case DownloadType.LocalTorzs:
                {
                    // The load is refused while a Feladojegyzek is open, and the user gets an
                    // alert instead.
                    if (FeladojegyzekManager.Instance.VanNyitottFeladojegyzek())
                    {
                        MainWindow.Alert(Lokalizacio.Instance.GetUIString("FRISSITES_VAN_NYITOTT_JEGYZEK_HIBA"));
                        return;
                    }

					var mgr = new UgyfelFajlManager();
					// A client-data download passes the task's Key together with the three parsed
					// settings.
					mgr.UgyfelFajlBetoltes(_task.TargetPath, _task.Key, isOnlineMode, maxElteresInOnline, maxElteresInOffline);
					break;
                }

                case DownloadType.GlobalCimadatok:
                case DownloadType.GlobalIranyitoszamok:
                case DownloadType.GlobalJellegek:
                case DownloadType.GlobalKozteruletek:
                case DownloadType.GlobalKorzetszamok:
                case DownloadType.GlobalIdoablakok:
                case DownloadType.GlobalHulladekok:
                {
					var mgr = new UgyfelFajlManager();
					// Global data sets go through the same loader but with a null key.
					mgr.UgyfelFajlBetoltes(_task.TargetPath, null, isOnlineMode, maxElteresInOnline, maxElteresInOffline);
					break;
				}

				// Full, GlobalOrszagok, GlobalValutak and any other type install nothing.
				default:
                    return;
            }
        }

        private bool CanInstall()
        {
            return IsTelepitheto;
        }
    }
}
