/*
 * Drives the shipment export/import screen. It exports the given shipments or search hits to an
 * XLS, XLSX, CSV or XML file, loads such a file into a DataTable, or watches a folder and imports
 * each file dropped there. A chosen file name is validated, and its extension picks the format;
 * for import, a header check runs on _workerfejlechez. The export or load itself runs on
 * _importExportBackgroundWorker, whose two-item result list is handled on completion and passed to
 * listeners through KuldemenyImportProcessEnd. Auto import loops on AutoImportWorker, feeding one
 * file at a time into that import worker and blocking on evtAutoImportFinished until
 * AutomatikusImportVege sets it.
 */
using System.Collections.Generic;
using Cimiratkitolto.Logic;
using System;
using MvvmValidation;
using System.Linq.Expressions;
using Cimiratkitolto.Logic.Common;
using System.IO;
using System.ComponentModel;
using Cimiratkitolto.Gui.ViewModel.Kereses;
using Telerik.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Input;
using System.Collections.ObjectModel;
using System.Threading;
using System.Data;
using Cimiratkitolto.Model;
using static Cimiratkitolto.Logic.ImpSzerkezet;
using static Cimiratkitolto.Logic.ImportHelper;
using System.Linq;
using System.Text;

namespace Cimiratkitolto.Gui.ViewModel
{

    class ucKuldemenyExpImp : ViewModelBase
    {
        #region [ Private fields ]
        /// <summary>
        /// Created only in the first constructor. Its execute toggles auto import or starts a
        /// single import, so the search-export instance leaves it null.
        /// </summary>
        private readonly RelayCommand _importCommand;
        /// <summary>
        /// Last export and import paths remembered by the saved structure; here they only pick the
        /// starting folder of the file dialogs.
        /// </summary>
        private readonly string _exportFileNev;
        private readonly string _importFileNev;
        /// <summary>
        /// Saved import structure and column order. It is null when built for search-result export,
        /// so the column list falls back to the default order and no file name or order is saved.
        /// </summary>
        private readonly ImpSzerkezet _mKuldImpSzerkUl;
        private readonly IList<KuldemenyTalalat> _mKuldemenyTalalatok;
        private readonly IList<Kuldemeny> _kuldemenyek;
        private readonly Feladojegyzek _feladojegyzek;
        /// <summary>
        /// Runs the actual export or file load; the watcher loop also hands files to it.
        /// </summary>
        private readonly BackgroundWorker _importExportBackgroundWorker;
        /// <summary>
        /// Runs only the header check of a freshly chosen import file, separately from the load
        /// worker.
        /// </summary>
        private readonly BackgroundWorker _workerfejlechez;
        /// <summary>
        /// Names of fields that failed validation. IsReady is true exactly when this is empty; the
        /// FileNev setter removes before re-adding, so a name is never listed twice.
        /// </summary>
        private readonly List<string> _colRendben = new List<string>();
        /// <summary>
        /// False when App.Current.RagszamEllenorzes returned false during construction;
        /// ImportCanExecute then keeps manual import disabled for the life of the screen.
        /// </summary>
        private readonly bool _vanSzabadRagszamTartomany = true;

        private RelayCommand exportCommand;
        private RelayCommand felCommand;
        private RelayCommand leCommand;
        private RelayCommand rendbenCommand;
        private RelayCommand szerkezetCommand;
        private RelayCommand tallozoCommand;
        private RelayCommand visszaCommand;
        /// <summary>
        /// Format derived from the current file name's extension by TipusBeallitas; the loader, the
        /// exporter and the header check all switch on it.
        /// </summary>
        private GlobalStatic.KivalaszthatoTipus allomanyTipus;
        private bool autoImport;
        private int currentProgress;
        private bool export;
        private bool import;
        /// <summary>
        /// Backing field of FileNev. AutomatikusImportVege also builds folder paths from it, so it
        /// must still hold the imported file when that runs.
        /// </summary>
        private string mFileNev;
        private ObservableCollection<OszlopHelper> importOszlopLista;
        private ObservableCollection<OszlopHelper> importSzerkezetOszlopLista;
        private ObservableCollection<OszlopHelper> oszlopLista;
        private OszlopHelper kivalasztottOszlop;
        private bool isEditalhatoFileNev;
        private bool isFejlec;
        private bool isLathatoExport;
        private bool isLathatoExportButton;
        private bool isLathatoImport;
        private bool isOszlopSorrend;
        private bool isSzerkezet;
        /// <summary>
        /// Table produced by the loader on the worker thread. On completion it becomes
        /// mdtKuldemenyAdatok, which KuldemenyImportProcessEnd hands to listeners.
        /// </summary>
        private DataTable mdtAdatokBg;
        private DataTable mdtKuldemenyAdatok;
        /// <summary>
        /// Name last sent to the header check. The completion handler compares it with the current
        /// name to detect a file picked in the meantime.
        /// </summary>
        private string _fejlecEllenorzottFileNev;

        private BeallitasokManager _mBeallitasokManager;
        /// <summary>
        /// Created on first use and cached for the life of this view model, as are the two settings
        /// objects read through it below.
        /// </summary>
        private BeallitasokManager mBeallitasokManager
        {
            get
            {
                if (_mBeallitasokManager == null)
                {
                    _mBeallitasokManager = new BeallitasokManager();
                }
                return _mBeallitasokManager;
            }
        }

        private CimiratNyomtatasBeallitas _mNyomtatasiBeallitasok;
        /// <summary>
        /// Read once on first access and reused by every later print call.
        /// </summary>
        private CimiratNyomtatasBeallitas mNyomtatasiBeallitasok
        {
            get
            {
                if (_mNyomtatasiBeallitasok == null)
                {
                    _mNyomtatasiBeallitasok = mBeallitasokManager.GetCimiratNyomtatasBeallitas();
                }
                return _mNyomtatasiBeallitasok;
            }
        }

        private Alapbeallitasok _mAlapbeallitasok;
        private Alapbeallitasok mAlapbeallitasok
        {
            get
            {
                if (_mAlapbeallitasok == null)
                {
                    _mAlapbeallitasok = mBeallitasokManager.GetAlapbeallitasok();
                }
                return _mAlapbeallitasok;
            }
        }

        // Automatikus import
        private bool _autoImportFolyamatban;
        /// <summary>
        /// Folder paths copied from the settings by ImportMunkakonyvtarakBeallitasa; an empty input
        /// path is what makes the watcher resolve them.
        /// </summary>
        private string _autoImportBemenetiMappa;
        private string _autoImportHibaMappa;
        private string _autoImportKimenetiMappa;
        /// <summary>
        /// Caption of the auto import button, switched between the START, STOP and stopping texts.
        /// </summary>
        private string _autoImportCommandText = string.Empty;
        /// <summary>
        /// Whole auto import log as one string, newest line first; see AddAiLog.
        /// </summary>
        private string _autoImportLog;

        #endregion [ Private fields ]


        #region [ Automatikus import ]

        #region [ Private fields ]

        /// <summary>
        /// Long-running folder watcher, created eagerly but wired to its handlers only on the first
        /// start.
        /// </summary>
        private BackgroundWorker AutoImportWorker = new BackgroundWorker();
        /// <summary>
        /// Ez a változó jelzi, hogy inicializálva van-e már a worker eseménykezelői
        /// </summary>
        private bool bAutoImportWorkerInitialized;
        /// <summary>
        /// Set while no auto-imported file is in progress. It is reset just before a file is handed
        /// to the import worker and set again by AutomatikusImportVege, so the watcher processes
        /// exactly one file at a time. It starts signalled, so the first wait passes.
        /// </summary>
        private ManualResetEvent evtAutoImportFinished = new ManualResetEvent(true);

        #endregion [ Private fields ]

        /// <summary>
        /// Elindítja az automatikus adatbevitelt
        /// </summary>
        /// <returns></returns>
        private bool StartAutoImportWorker()
        {
            bool bSikeresIndul = false;
            // Handlers are attached once. Without the flag, each restart would subscribe again,
            // and every completion would then run AutoImportWorkerCompleted several times.
            if (!bAutoImportWorkerInitialized)
            {
                AutoImportWorker.WorkerReportsProgress = false;
                AutoImportWorker.WorkerSupportsCancellation = true;
                AutoImportWorker.DoWork += new DoWorkEventHandler(DoAutoImportWorker);
                AutoImportWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(AutoImportWorkerCompleted);
                bAutoImportWorkerInitialized = true;
            }
            // Refuses to start while a previous run is still active or still winding down after a
            // stop request. It then returns false, so the caller leaves the UI in the stopped
            // state.
            if (!AutoImportWorker.IsBusy && !AutoImportWorker.CancellationPending)
            {
                // Re-signals the gate in case an earlier run was stopped while it waited on a
                // file, so the first file of this run is not blocked.
                evtAutoImportFinished.Set();
                AutoImportWorker.RunWorkerAsync();
                bSikeresIndul = true;
            }
            return bSikeresIndul;
        }

        /// <summary>
        /// A folyamatban lévő automatikus importálás leállítása
        /// </summary>
        private void StopAutoImportWorker()
        {
            // Only requests cancellation. The loop notices it within its one-second pause or its
            // five-second waits, and AutoImportWorkerCompleted then restores the UI.
            if (bAutoImportWorkerInitialized && AutoImportWorker.IsBusy && AutoImportWorker.WorkerSupportsCancellation && !AutoImportWorker.CancellationPending)
            {
                AutoImportWorker.CancelAsync();
            }
        }

        /// <summary>
        /// Meghatározza az importmappákat
        /// </summary>
        private void ImportMunkakonyvtarakBeallitasa()
        {
            // The flag turns true once a folder has been created, and later creations are not
            // logged. Example: the input folder exists while the error and output folders are
            // missing; this gives one log line for the error folder and creates the output folder
            // silently.
            bool bTalaltVanLetezoMappa = false;
            AddAiLog(Lokalizacio.Instance.GetUIString("AUTO_IMP_MAPPA_ELLENORZES"));
            if (!Directory.Exists(mAlapbeallitasok.AutoImportBemMappa))
            {
                bTalaltVanLetezoMappa = true;
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("MAPPA_LETREHOZASA"), mAlapbeallitasok.AutoImportBemMappa));
                Directory.CreateDirectory(mAlapbeallitasok.AutoImportBemMappa);
            }
            if (!Directory.Exists(mAlapbeallitasok.AutoImportHibaMappa))
            {
                if (!bTalaltVanLetezoMappa)
                {
                    AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("MAPPA_LETREHOZASA"), mAlapbeallitasok.AutoImportHibaMappa));
                }
                Directory.CreateDirectory(mAlapbeallitasok.AutoImportHibaMappa);
                bTalaltVanLetezoMappa = true;
            }
            if (!Directory.Exists(mAlapbeallitasok.AutoImportKimMappa))
            {
                if (!bTalaltVanLetezoMappa)
                {
                    AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("MAPPA_LETREHOZASA"), mAlapbeallitasok.AutoImportKimMappa));
                }
                Directory.CreateDirectory(mAlapbeallitasok.AutoImportKimMappa);
            }
            // Paths are copied from settings even when the folders already existed.
            // DoAutoImportWorker calls this only while the input path is empty, so they are
            // resolved once per instance.
            _autoImportBemenetiMappa = mAlapbeallitasok.AutoImportBemMappa;
            _autoImportKimenetiMappa = mAlapbeallitasok.AutoImportKimMappa;
            _autoImportHibaMappa = mAlapbeallitasok.AutoImportHibaMappa;
        }

        /// <summary>
        /// Az automatikus importáló worker
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="eventArgs"></param>
        private void DoAutoImportWorker(object sender, DoWorkEventArgs eventArgs)
        {
            BackgroundWorker bgWorker = sender as BackgroundWorker;
            try
            {
                if (string.IsNullOrEmpty(_autoImportBemenetiMappa))
                {
                    ImportMunkakonyvtarakBeallitasa();
                }
                // Polls the input folder until cancelled. Each pass lists the folder again, so
                // files that were skipped or left in place are retried on the next pass.
                while (true)
                {
                    if (bgWorker.CancellationPending)
                    {
                        eventArgs.Cancel = true;
                        break;
                    }
                    // An empty folder falls through to the one-second pause. Otherwise the files
                    // are taken oldest first, by last write time.
                    List<FileInfo> fajlok = Directory.GetFiles(_autoImportBemenetiMappa).Select((x) => new FileInfo(x)).ToList();
                    if (fajlok != null && fajlok.Count > 0)
                    {
                        //legrégebben módosítottak elől
                        fajlok = fajlok.OrderBy(x => x.LastWriteTime).ToList();
                        foreach (FileInfo fInfo in fajlok)
                        {
                            // A file is skipped for this pass while a manual import or export is
                            // running; it stays in the input folder and is picked up on a later
                            // pass.
                            if (!_importExportBackgroundWorker.IsBusy && !_importExportBackgroundWorker.CancellationPending)
                            {
                                // Waits until the previous file has been finished, in five-second
                                // slices so a stop request is noticed. A stop during the wait
                                // throws, which ends the loop through the catch below with Cancel
                                // already set.
                                while (!evtAutoImportFinished.WaitOne(5000))
                                {
                                    if (bgWorker.CancellationPending)
                                    {
                                        eventArgs.Cancel = true;
                                        throw new Exception("Várakozás közben leállítási parancs érkezett!");

                                    }
                                }
                                // Assigning FileNev sets allomanyTipus from the extension; the
                                // setter's header check is skipped while AutoImportFolyamatban is
                                // true.
                                FileNev = fInfo.FullName;
                                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMP_FILE_START"), FileNev));
                                // Reset before the import starts, so the wait below holds until
                                // this file is finished.
                                evtAutoImportFinished.Reset();
                                // Started through the UI dispatcher, so the worker's progress and
                                // completion events are raised on the UI thread.
                                App.Current.Dispatcher.Invoke(() =>
                                {
                                    _importExportBackgroundWorker.RunWorkerAsync();
                                });
                                // The gate is set only by AutomatikusImportVege or a new start, so
                                // until one of them runs, only a stop request ends this wait.
                                while (!evtAutoImportFinished.WaitOne(5000))
                                {
                                    if (bgWorker.CancellationPending)
                                    {
                                        eventArgs.Cancel = true;
                                        throw new Exception("Várakozás közben (import indítása után) leállítási parancs érkezett!");
                                    }
                                }
                            }
                        }
                    }
                    Thread.Sleep(1000);
                }
            }
            catch (Exception ex)
            {
                // Any failure ends the watcher, including the stop exceptions thrown above and
                // folder access errors. It is logged, and RunWorkerCompleted still runs.
                Logolas.Instance.Error("AutoImportWorker hiba!", ex);
            }
        }

        /// <summary>
        /// Az automatikus import leállása után fut a UI szálon
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="eventArgs"></param>
        private void AutoImportWorkerCompleted(object sender, RunWorkerCompletedEventArgs eventArgs)
        {
            // Whether the loop was stopped or failed, the caption, the log and the menu are
            // restored here.
            AutoImportFolyamatban = false;
            AutoImportCommandText = Lokalizacio.Instance.GetUIString("START");
            AddAiLog(Lokalizacio.Instance.GetUIString("AUTO_IMP_STOP"));
            App.Current.SetEngedelyezettMenu(true);
        }

        internal void AddAiLog(string line)
        {
            // Prepends rather than appends. Adding B to a log holding "A" gives the time and B, a
            // line break, then A, so the newest entry is shown first.
            StringBuilder sbLog = new StringBuilder();
            sbLog.AppendLine(string.Format("{0} {1}", DateTime.Now, line));
            sbLog.Append(AutoImportLog);
            AutoImportLog = sbLog.ToString();
        }

        /// <summary>
        /// Automatikus import végén, saját függvényben kezeljük a fájl áthelyezését és a log bejegyzéseket
        /// </summary>
        /// <param name="isSikeres"></param>
        /// <param name="pKuldemenyek"></param>
        /// <param name="pJavitott"></param>
        /// <param name="pTorolt"></param>
        internal void AutomatikusImportVege(bool isSikeres, int pKuldemenyek, int pJavitott, int pTorolt)
        {
            // Source and target are built from the file's name only, so the file is expected to
            // sit directly in the input folder. A same-named file at the target is deleted first,
            // so File.Move does not throw.
            FileInfo fInfo = new FileInfo(mFileNev);
            if (isSikeres)
            {
                string fNew = Path.Combine(_autoImportKimenetiMappa, fInfo.Name);
                if (File.Exists(fNew))
                {
                    File.Delete(fNew);
                }
                File.Move(Path.Combine(_autoImportBemenetiMappa, fInfo.Name), fNew);
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMP_FILE_SUCCESS"), pKuldemenyek));
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_IMPORTALT"), pKuldemenyek));
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_JAVITOTT"), pJavitott));
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_TOROLT"), pTorolt));
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_FELADOJEGYZEK"), _feladojegyzek.KuldemenyekSzama));
            }
            else
            {
                // A failed file is moved to the error folder only if it can be opened. A file
                // still locked stays in the input folder and is retried on the next pass.
                if (AllomanyMegnyithatoOlvasasra(mFileNev))
                {
                    string fNew = Path.Combine(_autoImportHibaMappa, fInfo.Name);
                    if (File.Exists(fNew))
                    {
                        File.Delete(fNew);
                    }
                    File.Move(Path.Combine(_autoImportBemenetiMappa, fInfo.Name), fNew);
                    AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMP_FILE_FAILED"), mFileNev));
                }
                else
                {
                    AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMP_FILE_READ_ERROR"), mFileNev));
                }
            }
            // Releases the watcher loop after either outcome, so it can take the next file.
            evtAutoImportFinished.Set();
        }

        /// <summary>
        /// Prints the shipments of _feladojegyzek whose identifier matches an entry of
        /// pKuldemenyek, then marks them printed and saves the list. NyomtatasKesz is raised in
        /// every outcome: directly when automatic printing is off, otherwise through the UI
        /// dispatcher.
        /// </summary>
        internal void ImportCimiratNyomtatas(List<Kuldemeny> pKuldemenyek)
        {
            if (!mNyomtatasiBeallitasok.bAutomatikusNyomtatas)
            {
                this.OnNyomtatasCompleted();
                return;
            }
            try
            {
                // Only the list's shipments whose identifier matches an imported one are printed
                // and then marked as printed.
                var nyomtatandok = _feladojegyzek.Kuldemenyek.Where(fk => pKuldemenyek.Any(pk => pk.Azonosito == fk.Azonosito)).ToList();
                var cimiratManager = new Logic.Cimirat.CimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc), mNyomtatasiBeallitasok) { Kuldemenyek = nyomtatandok };
                // Normal shipments use the CimiratA4 printer settings, and inverse and net parcel
                // ones use CimiratA5. A missing printer setting throws and skips the rest.
                if (cimiratManager.IsVanNormalKuldemeny)
                {
                    var pSettingsCimirat = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.CimiratA4, cimiratManager.NyomtatasiBeallitasok);
                    if (pSettingsCimirat == null)
                    {
                        throw new Exception("Nincsen kiválasztott nyomtató! (Cimirat A4)");
                    }
                    cimiratManager.Nyomtatas(pSettingsCimirat, Logic.Cimirat.CimiratManager.NyomtatandoCimiratTipus.Normal);
                }
                if (cimiratManager.IsVanInverzNetKuldemeny)
                {
                    var pSettingsCimirat = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.CimiratA5, cimiratManager.NyomtatasiBeallitasok);
                    if (pSettingsCimirat == null)
                    {
                        throw new Exception("Nincsen kiválasztott nyomtató! (Cimirat A5)");
                    }
                    cimiratManager.Nyomtatas(pSettingsCimirat, Logic.Cimirat.CimiratManager.NyomtatandoCimiratTipus.Inverz, Logic.Cimirat.CimiratManager.NyomtatandoCimiratTipus.Netcsomag);
                }
                // Status is set only after both batches have printed. Any exception before this
                // leaves every shipment unmarked and the list unsaved, even if the A4 batch
                // already went out.
                foreach (var kuldi in nyomtatandok)
                {
                    kuldi.CimiratStatusz = Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
                }
                this._feladojegyzek.Save();
            }
            catch (Exception e)
            {
                Logolas.Instance.Error("Küldemény import, nyomtatási hiba!", e);
            }
            finally
            {
                App.Current.Dispatcher.Invoke(new System.Action(() => { this.OnNyomtatasCompleted(); }));
            }
        }
        #endregion [ Automatikus import ]


        #region [ Contructors ]
        /// <summary>
        /// Export or import of a delivery list's shipments. exportImport true opens in export mode;
        /// false opens in import mode, where auto import is also available.
        /// </summary>
        public ucKuldemenyExpImp(IList<Kuldemeny> kuldemenyek, Feladojegyzek pFeladojegyzek, bool exportImport) : base(false)
        {
            // The rule is registered first, so the Export or Import assignment below, which clears
            // FileNev, already records the empty name as invalid and leaves IsReady false.
            Validator.AddRule(() => FileNev, () =>
                 RuleResult.Assert(!String.IsNullOrEmpty(FileNev), Lokalizacio.Instance.GetUIString("FIELDREQUIRED"))
                 );
            _feladojegyzek = pFeladojegyzek;
            _importExportBackgroundWorker = new BackgroundWorker();
            _workerfejlechez = new BackgroundWorker();
            _importExportBackgroundWorker.WorkerSupportsCancellation = true;
            _workerfejlechez.WorkerSupportsCancellation = true;
            _autoImportCommandText = Lokalizacio.Instance.GetUIString("START");
            IsLathatoExport = exportImport;
            IsLathatoImport = !exportImport;
            IsEditalhatoFileNev = false;
            if (!App.Current.RagszamEllenorzes(false, true, 1, 1))
            {
                _vanSzabadRagszamTartomany = false;
            };
            if (exportImport)
            {
                Export = true;
            }
            else
            {
                Import = true;
            }
            // Only raises the change notification; IsReady still depends on _colRendben.
            IsReady = true;
            _kuldemenyek = kuldemenyek;
            _mKuldemenyTalalatok = null;
            // The header is assumed valid until a check on a chosen file says otherwise.
            IsFejlec = true;

            // parancs
            _importCommand = new RelayCommand(() =>
            {
                // In auto mode this one command toggles the watcher. A running watcher is asked to
                // stop, and the caption shows the stopping text until AutoImportWorkerCompleted
                // resets it; otherwise a successful start disables the menu and switches the
                // caption to STOP.
                if (autoImport)
                {
                    if (AutoImportFolyamatban)
                    {
                        AutoImportCommandText = Lokalizacio.Instance.GetUIString("LEALLITAS_FOLYAMATBAN");
                        StopAutoImportWorker();
                    }
                    else
                    {
                        if (StartAutoImportWorker())
                        {
                            AutoImportFolyamatban = true;
                            App.Current.SetEngedelyezettMenu(false);
                            AutoImportCommandText = Lokalizacio.Instance.GetUIString("STOP");
                            AddAiLog(Lokalizacio.Instance.GetUIString("AUTO_IMP_START"));
                        }
                    }
                }
                else
                {
                    // Manual import loads the chosen file once on the import worker.
                    _importExportBackgroundWorker.RunWorkerAsync();
                }
            },
            () =>
            {
                // Auto mode keeps the button enabled so the watcher can always be started or
                // stopped. Manual import needs ImportCanExecute: an idle worker, readiness, a
                // saved structure or valid header, and a passed range check.
                return autoImport || ImportCanExecute();
            });

            _importExportBackgroundWorker.DoWork += ImportExportVegrehajtasa;
            _importExportBackgroundWorker.ProgressChanged += ProgressChanged;
            _importExportBackgroundWorker.WorkerReportsProgress = true;
            _importExportBackgroundWorker.RunWorkerCompleted += ImportExportBackgroundWorkerBefejezve;

            _workerfejlechez.DoWork += DoWorkfejlechez;
            _workerfejlechez.ProgressChanged += ProgressChanged;
            _workerfejlechez.WorkerReportsProgress = true;
            _workerfejlechez.RunWorkerCompleted += worker_RunWorkerCompletedfejlechez;




            // The structure columns must exist before ImpSzerkezet is built from them, and
            // ImpSzerkezet must exist before OszlopListaFeltolt, which reads its saved order.
            ImportSzerkezetOszlopListaFeltolt();

            _mKuldImpSzerkUl = new ImpSzerkezet(ImportTipus.Kuldemeny, importSzerkezetOszlopLista, false);
            IsSzerkezet = _mKuldImpSzerkUl.IsMentettSzerkezet;
            _exportFileNev = _mKuldImpSzerkUl.MentettEXPFileName;
            _importFileNev = _mKuldImpSzerkUl.MentettIMPFileName;

            OszlopListaFeltolt(GlobalStatic.GetKuldemenyOszlopok());
        }

        // Keresési eredmény export
        public ucKuldemenyExpImp(IList<KuldemenyTalalat> kuldemenyek) : base(false)
        {
            // Export-only variant for search hits. _mKuldImpSzerkUl stays null, so the column
            // order comes from the default search columns, and neither the file name nor the order
            // is saved.
            Validator.AddRule(() => FileNev, () =>
                 RuleResult.Assert(!String.IsNullOrEmpty(FileNev), Lokalizacio.Instance.GetUIString("FIELDREQUIRED"))
                 );
            _importExportBackgroundWorker = new BackgroundWorker { WorkerSupportsCancellation = true };
            _workerfejlechez = new BackgroundWorker();
            IsEditalhatoFileNev = false;
            Export = true;
            IsLathatoExport = true;
            IsLathatoImport = false;

            IsReady = true;
            _kuldemenyek = null;
            _mKuldemenyTalalatok = kuldemenyek;
            IsFejlec = true;

            _importExportBackgroundWorker.DoWork += ImportExportVegrehajtasa;
            _importExportBackgroundWorker.ProgressChanged += ProgressChanged;
            _importExportBackgroundWorker.WorkerReportsProgress = true;
            _importExportBackgroundWorker.RunWorkerCompleted += ImportExportBackgroundWorkerBefejezve;

            _workerfejlechez.DoWork += DoWorkfejlechez;
            _workerfejlechez.ProgressChanged += ProgressChanged;
            _workerfejlechez.WorkerReportsProgress = true;
            _workerfejlechez.RunWorkerCompleted += worker_RunWorkerCompletedfejlechez;



            OszlopListaFeltolt(GlobalStatic.GetKeresesOszlopok());

        }
        #endregion [ Contructors ]

        #region AutoImport

        /// <summary>
        /// Also read by the FileNev setter and by the header check completion, which suppress
        /// header checks while the watcher runs.
        /// </summary>
        public bool AutoImportFolyamatban
        {
            get
            {
                return _autoImportFolyamatban;
            }
            set
            {
                if (_autoImportFolyamatban != value)
                {
                    _autoImportFolyamatban = value;
                    OnPropertyChanged("AutoImportFolyamatban");
                }
            }
        }

        public string AutoImportCommandText
        {
            get { return _autoImportCommandText; }
            set
            {
                _autoImportCommandText = value;
                OnPropertyChanged("AutoImportCommandText");
            }
        }
        #endregion AutoImport

         #region [ Public properties ]
        /// <summary>
        /// Driven by both workers' progress reports; reset to 0 by the back, cancel and process-end
        /// paths.
        /// </summary>
        public int CurrentProgress
        {
            get => currentProgress;
            private set
            {
                if (currentProgress != value)
                {
                    currentProgress = value;
                    OnPropertyChanged("CurrentProgress");
                }
            }
        }

        /// <summary>
        /// Ready means no field is listed in _colRendben. The setter ignores its value and only
        /// re-raises the notification.
        /// </summary>
        public bool IsReady
        {
            get
            {
                return _colRendben.Count == 0;
            }
            private set
            {
                OnPropertyChanged("IsReady");
            }
        }

        public string AutoImportLog
        {
            get { return _autoImportLog; }
            set
            {
                _autoImportLog = value;
                OnPropertyChanged("AutoImportLog");
            }
        }




        public bool IsSzerkezet
        {
            get => isSzerkezet;
            private set
            {
                isSzerkezet = value;
                OnPropertyChanged("IsSzerkezet");
            }
        }

        public bool IsFejlec
        {
            get => isFejlec;
            private set
            {
                isFejlec = value;
                OnPropertyChanged("IsFejlec");
            }
        }

        public string SorrendTitle => Lokalizacio.Instance.GetUIString("KULDEXPTITLE");

        public string ExpImpTitle => Export ? Lokalizacio.Instance.GetUIString("KULDEXPORTTITLE") : Lokalizacio.Instance.GetUIString("KULDIMPORTTITLE");


        public bool IsOszlopSorrend
        {
            get => isOszlopSorrend;
            set
            {
                isOszlopSorrend = value;
                OnPropertyChanged("IsOszlopSorrend");
            }
        }

        /// <summary>
        /// A real mode change clears the file name, which re-validates it and removes readiness
        /// until a new file is chosen.
        /// </summary>
        public bool Export
        {
            get => export;
            set
            {
                if (export != value)
                {
                    FileNev = "";
                }
                export = value;
                OnPropertyChanged("Export");
                if (export)
                {
                    IsLathatoExportButton = true;
                }
                else
                {
                    IsLathatoExportButton = false;
                }
            }
        }

        public bool Import
        {
            get => import;
            set
            {
                // Like Export, a real change clears FileNev.
                if (import != value)
                {
                    FileNev = "";
                }
                import = value;
                OnPropertyChanged("Export");
                if (import)
                {
                    IsLathatoExportButton = false;
                }
                else
                {
                    IsLathatoExportButton = false;
                }
            }
        }

        /// <summary>
        /// A real change clears FileNev, which makes IsReady false, but ImportCommand stays enabled
        /// in auto mode regardless.
        /// </summary>
        public bool AutoImport
        {
            get { return autoImport; }
            set
            {
                if (autoImport != value)
                {
                    FileNev = "";
                }
                autoImport = value;
                OnPropertyChanged("AutoImport");
                if (autoImport)
                {
                    IsLathatoExportButton = false;
                }
            }
        }

        public bool IsLathatoExportButton
        {
            get => isLathatoExportButton;
            private set
            {
                isLathatoExportButton = value;
                OnPropertyChanged("IsLathatoExportButton");
            }
        }

        public bool IsLathatoExport
        {
            get => isLathatoExport;
            private set
            {
                isLathatoExport = value;
                OnPropertyChanged("IsLathatoExport");
            }
        }

        public bool IsLathatoImport
        {
            get => isLathatoImport;
            private set
            {
                isLathatoImport = value;
                OnPropertyChanged("IsLathatoImport");
            }
        }

        public string FileNev
        {
            get => mFileNev;
            set
            {
                // Removing first keeps _colRendben free of duplicates. Example: setting "" marks
                // FileNev invalid and IsReady false; setting "lista.csv" clears the mark and sets
                // the format to CSV.
                _colRendben.Remove("FileNev");
                mFileNev = value;
                if (!Validator.Validate(() => FileNev).IsValid)
                {
                    _colRendben.Add("FileNev");
                }
                // The format must follow every name change, because the loader, the exporter and
                // the header check all switch on allomanyTipus.
                TipusBeallitas(mFileNev);
                OnPropertyChanged("IsReady");
                OnPropertyChanged("FileNev");
                // For import, each newly chosen file starts a header check in the background. Auto
                // import skips it because it works only from the saved structure. If a previous
                // check is still running, the newest name is checked when that one completes.
                if (!Export && !string.IsNullOrEmpty(mFileNev) && !AutoImportFolyamatban && !_workerfejlechez.IsBusy)
                {
                    // Recorded before starting, so the completion handler can tell whether the
                    // name changed during the check.
                    _fejlecEllenorzottFileNev = mFileNev;
                    _workerfejlechez.RunWorkerAsync();
                }
            }
        }

        public bool IsEditalhatoFileNev
        {
            get => isEditalhatoFileNev;
            private set
            {
                isEditalhatoFileNev = value;
                OnPropertyChanged("IsEditalhatoFileNev");
            }
        }

        /// <summary>
        /// Lets the column order panel bind to this same instance.
        /// </summary>
        public ucKuldemenyExpImp OszlopSorrendDataContext => this;

        public OszlopHelper KivalasztottOszlop
        {
            get => kivalasztottOszlop;
            set
            {
                kivalasztottOszlop = value;
                OnPropertyChanged("KivalasztottOszlop");
            }
        }

        public ObservableCollection<OszlopHelper> OszlopLista
        {
            get => oszlopLista;
            set
            {
                oszlopLista = value;
                OnPropertyChanged("OszlopLista");
            }
        }
        #endregion [ Public properties ]

        #region [ Commands ]
        /// <summary>
        /// Az importálás parancs
        /// </summary>
        public RelayCommand ImportCommand => _importCommand;

        /// <summary>
        /// Browsing is possible while ready or before any name is chosen, but not while a file is
        /// being exported or imported.
        /// </summary>
        public RelayCommand TallozoCommand => tallozoCommand ?? (tallozoCommand = new RelayCommand(
                   () => TallozoExecute(),
                   () => (IsReady || string.IsNullOrEmpty(FileNev)) && !_importExportBackgroundWorker.IsBusy)
               );

        /// <summary>
        /// Export needs a valid file name and an idle worker.
        /// </summary>
        public RelayCommand ExportCommand => exportCommand ?? (exportCommand = new RelayCommand(
                            () => _importExportBackgroundWorker.RunWorkerAsync(),
                            () => !_importExportBackgroundWorker.IsBusy && IsReady)
                        );

        public RelayCommand RendbenCommand
        {
            get
            {
                return rendbenCommand ?? (rendbenCommand = new RelayCommand(
                   () =>
                   {
                       IsOszlopSorrend = false;
                       // Saving the column order and the export name needs the structure object,
                       // so the search-export instance only closes the panel.
                       if (_mKuldImpSzerkUl != null)
                       {
                           ImpSzerkezet.ExpOszlopSorrendMent(ImportTipus.Kuldemeny, oszlopLista);
                           _mKuldImpSzerkUl.KuldemenyExpFileNevMent(mFileNev);
                       }
                   },
                  () => true)
               );
            }
        }

        public RelayCommand VisszaCommand => visszaCommand ?? (visszaCommand = new RelayCommand(
                       () => OnVisszalepes(),
                       () => !_importExportBackgroundWorker.IsBusy)
                   );

        /// <summary>
        /// Up and down act on the selected column; see Mozgat.
        /// </summary>
        public RelayCommand FelCommand => felCommand ?? (felCommand = new RelayCommand(
                            () => Mozgat(true),
                            () => kivalasztottOszlop != null)
                        );

        public RelayCommand LeCommand => leCommand ?? (leCommand = new RelayCommand(
                            () => Mozgat(false),
                            () => kivalasztottOszlop != null)
                        );

        public RelayCommand SzerkezetCommand
        {
            get
            {
                return szerkezetCommand ?? (szerkezetCommand = new RelayCommand(
                   () => SzerkezetExecute(),
                   () => SzerkezetCanExecute())
               );
            }
        }
        #endregion [ Commands ]

        #region [ Public event ]
        public delegate void KuldemenyImportSzerkezetEventHandler(object source, KuldImpSzerkezetEventArgs e);
        /// <summary>
        /// Carries the structure object to listeners of Szerkezet, which SzerkezetExecute raises in
        /// import mode.
        /// </summary>
        public class KuldImpSzerkezetEventArgs : EventArgs
        {
            public ImpSzerkezet KuldemenyImportSzerkezet;
            public KuldImpSzerkezetEventArgs(ImpSzerkezet kuldemenyImportSzerkezet)
            {
                KuldemenyImportSzerkezet = kuldemenyImportSzerkezet;
            }
        }
        public event KuldemenyImportSzerkezetEventHandler Szerkezet;
        protected void OnSzerkezet(ImpSzerkezet kuldemenyImportSzerkezet)
        {
            if (Szerkezet != null)
            {
                KuldImpSzerkezetEventArgs myArg = new KuldImpSzerkezetEventArgs(kuldemenyImportSzerkezet);
                Szerkezet(this, myArg);
            }
        }

        public event EventHandler Visszalepes;

        protected void OnVisszalepes()
        {
            // The file name and progress are reset only when a listener is attached.
            if (Visszalepes != null)
            {
                FileNev = string.Empty;
                CurrentProgress = 0;
                Visszalepes(this, EventArgs.Empty);
            }
        }

        public event EventHandler NyomtatasKesz;

        /// <summary>
        /// Tells listeners that the print step has finished, whether it printed, was disabled or
        /// failed.
        /// </summary>
        protected void OnNyomtatasCompleted()
        {
            if (NyomtatasKesz != null)
            {
                NyomtatasKesz(this, EventArgs.Empty);
            }
        }

        public event EventHandler Megsem;

        /// <summary>
        /// Raised when the import worker was cancelled or returned no result.
        /// </summary>
        protected void OnMegsem()
        {
            if (Megsem != null)
            {
                CurrentProgress = 0;
                Megsem(this, EventArgs.Empty);
            }
        }

        public delegate void KuldemenyImportProcessEndEventHandler(object source, KuldImpProcessEndEventArgs e);
        public class KuldImpProcessEndEventArgs : EventArgs
        {
            public DataTable dtKuldemenyAdatok;
            public KuldImpProcessEndEventArgs(DataTable dtkuldemenyadatok)
            {
                dtKuldemenyAdatok = dtkuldemenyadatok;
            }
        }

        public event KuldemenyImportProcessEndEventHandler KuldemenyImportProcessEnd;

        /// <summary>
        /// Hands the loaded table to listeners. In auto mode FileNev is kept, because
        /// AutomatikusImportVege builds its source and target paths from it.
        /// </summary>
        protected void OnProcessEnd()
        {
            if (KuldemenyImportProcessEnd != null)
            {
                CurrentProgress = 0;
                if (!AutoImport)
                {
                    FileNev = string.Empty;
                }
                KuldemenyImportProcessEnd(this, new KuldImpProcessEndEventArgs(mdtKuldemenyAdatok));
            }

        }
        #endregion [ Public event ]

        #region [ Private methods ]

        /// <summary>
        /// Runs on the worker thread and reports through e.Result as a list: first an exception or
        /// null, then the loaded table or null. The completion handler treats a null or empty list
        /// as cancel.
        /// </summary>
        private void ImportExportVegrehajtasa(object sender, DoWorkEventArgs e)
        {
            // Only notifies; readiness is unchanged.
            IsReady = false;
            List<object> a = new List<object>();
            if (export)
            {
                // Remembers the export path in the saved structure before writing.
                if (_mKuldImpSzerkUl != null)
                {
                    _mKuldImpSzerkUl.KuldemenyExpFileNevMent(mFileNev);
                }
                Exception ex_ = KuldemenyMentes();
                a.Add(ex_);
                a.Add(null);
                e.Result = a;
            }
            else
            {
                // Waits for a file that another program may still hold open. After each failure it
                // sleeps 500, then 1000, then 2000 ms, so three failed open attempts and about 3.5
                // s pass before an IOException is reported.
                int iProbaNum = 1;
                int iSleepTime = 500;
                while (!AllomanyMegnyithatoOlvasasra(mFileNev))
                {
                    // A cancelled wait returns without a result, which the completion handler
                    // treats as cancel.
                    if (_importExportBackgroundWorker.CancellationPending)
                    {
                        return;
                    }
                    iProbaNum++;
                    Thread.Sleep(iSleepTime);
                    iSleepTime *= 2;
                    if (iProbaNum >= 4)
                    {
                        // When cancelled at the last attempt, the list stays empty, which again
                        // means cancel.
                        if (!_importExportBackgroundWorker.CancellationPending)
                        {
                            a.Add(new IOException(Lokalizacio.Instance.GetUIString("FAJL_NYITAS_HIBA")));
                        }
                        e.Result = a;
                        return;
                    }
                }
                if (_importExportBackgroundWorker.CancellationPending)
                {
                    return;
                }
                // The import path is remembered only after the file could be opened.
                _mKuldImpSzerkUl.KuldemenyImpFileNevMent(mFileNev);

                Exception ex_ = KuldemenyBetoltes();
                if (_importExportBackgroundWorker.CancellationPending)
                {
                    e.Result = null;
                }
                a.Add(ex_);
                a.Add(mdtAdatokBg);
                e.Result = a;
            }
        }
        /// <summary>
        /// Ellenőrzi, hogy a fájl megnyitható-e (megnyitotta-e valaki más)
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        private bool AllomanyMegnyithatoOlvasasra(string fileName)
        {
            try
            {
                // Opening for read is the test; any failure, such as a missing file or a lock held
                // by another program, counts as not openable.
                using (FileStream inputStream = File.Open(fileName, FileMode.Open, FileAccess.Read))
                {
                    return true;
                }
            }
            catch
            {
                return false;
            }
        }

        private void ImportExportBackgroundWorkerBefejezve(object sender, RunWorkerCompletedEventArgs e)
        {
            // A worker exception is wrapped into the same two-item shape, with no table.
            List<object> a = e.Error == null ? (List<object>)e.Result : new List<object> { e.Error, null };
            // Makes WPF re-query CanExecute now that the worker is idle, so the buttons update
            // without waiting for user input.
            CommandManager.InvalidateRequerySuggested();
            if (_importExportBackgroundWorker.CancellationPending || a == null || a.Count <= 0)
            {
                OnMegsem();
                return;
            }

            // IOException marks file-level problems: a locked file, an unknown extension, or a
            // copy count above 999. These show an alert with the file name, and both tables are
            // cleared before listeners are told.
            if (!(a[0] is IOException))
            {
                Exception ex = (Exception)a.ElementAt(0);

                mdtKuldemenyAdatok = (DataTable)a.ElementAt(1);

                if (ex == null)
                {
                    if (Export)
                    {
                        DialogParameters dialogParameters = new DialogParameters
                        {
                            Content = Lokalizacio.Instance.GetUIString("EXPORTSUCCESS")
                        };
                        App.Current.SharedDialogService.ShowWindow(dialogParameters, DialogWindowType.Information, ProcessTheAnswerSaved);
                    }
                    else
                    {
                        // Logs to the auto import log even in manual mode, then hands the table
                        // on.
                        AddAiLog(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_FAJL_IMPORT"));
                        OnProcessEnd();
                    }
                }
                else if (AutoImportFolyamatban)
                {
                    // In auto mode, other load errors are logged and the file goes to the error
                    // folder, which also releases the watcher, instead of showing a dialog.
                    CurrentProgress = 0;
                    Logolas.Instance.Error("AutoImport fájl betöltési hiba!", ex);
                    AutomatikusImportVege(false, 0, 0, 0);
                }
                else
                {
                    App.Current.ActivateMainWindow();
                    HibaMegjelenit(ex);
                    CurrentProgress = 0;
                }
            }
            else
            {
                DialogParameters dialogParameters = new DialogParameters
                {
                    Content = string.Format(((IOException)a[0]).Message, mFileNev),
                    Header = Lokalizacio.Instance.GetUIString("HIBA")
                };
                App.Current.ActivateMainWindow();

                // Listeners are notified only after the user closes the alert.
                App.Current.SharedDialogService.ShowWindow(dialogParameters, DialogWindowType.Alert,
                    (WindowClosedEventArgs args) =>
                    {
                        mdtKuldemenyAdatok = null;
                        mdtAdatokBg = null;
                        OnProcessEnd();
                    });
            }
        }

        /// <summary>
        /// After the export success dialog closes, the screen goes back, clearing the name and
        /// progress.
        /// </summary>
        public void ProcessTheAnswerSaved(WindowClosedEventArgs result)
        {
            OnVisszalepes();
        }

        private void DoWorkfejlechez(object sender, DoWorkEventArgs e)
        {
            IsReady = false;
            List<object> a = new List<object>();
            bool fejlec = FejlecEllenorzese();
            a.Add(fejlec);
            e.Result = a;
        }

        private void worker_RunWorkerCompletedfejlechez(object sender, RunWorkerCompletedEventArgs e)
        {
            List<object> a = (List<object>)e.Result;
            CommandManager.InvalidateRequerySuggested();
            bool fejlec;
            fejlec = (bool)a.ElementAt(0);
            IsFejlec = fejlec;
            // If the user picked another file while the check ran, that newer name is checked now.
            // Example: a.csv is being checked when b.xlsx is chosen, and the setter skips it
            // because the worker is busy; here b.xlsx differs from a.csv, so b.xlsx is checked
            // next.
            if (!Export && !string.IsNullOrEmpty(mFileNev) && !AutoImportFolyamatban && mFileNev != _fejlecEllenorzottFileNev)
            {
                _fejlecEllenorzottFileNev = mFileNev;
                _workerfejlechez.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Shared by both workers.
        /// </summary>
        private void ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            CurrentProgress = e.ProgressPercentage;
        }

        /// <summary>
        /// Refreshes IsSzerkezet from the structure object; ImportCanExecute accepts a saved
        /// structure in place of a valid header.
        /// </summary>
        public void KuldemenyImportSzerkezetFelolvasasa()
        {
            IsSzerkezet = _mKuldImpSzerkUl.IsMentettSzerkezet;
        }

        /// <summary>
        /// Moves the selected column one place, and at the top or bottom it stays put. Example: a
        /// column at index 2 moved up is removed and inserted at 1.
        /// </summary>
        private void Mozgat(bool bFel)
        {
            if (kivalasztottOszlop != null)
            {
                if (oszlopLista.Contains(kivalasztottOszlop))
                {
                    OszlopHelper ohelper = kivalasztottOszlop;
                    int nIndex = oszlopLista.IndexOf(ohelper);

                    if (bFel)
                    {
                        if (nIndex > 0)
                        {
                            oszlopLista.Remove(ohelper);
                            oszlopLista.Insert(nIndex - 1, ohelper);
                        }
                    }
                    else
                    {
                        if (nIndex < (oszlopLista.Count - 1))
                        {
                            oszlopLista.Remove(ohelper);
                            oszlopLista.Insert(nIndex + 1, ohelper);
                        }
                    }
                    // Assigned again so the selection notification fires for the moved item.
                    KivalasztottOszlop = ohelper;
                }
            }
        }

        /// <summary>
        /// Filled once; the ImpSzerkezet objects are built from this list.
        /// </summary>
        private void ImportSzerkezetOszlopListaFeltolt()
        {
            if (importSzerkezetOszlopLista == null)
            {
                importSzerkezetOszlopLista = new ObservableCollection<OszlopHelper>();
                IList<OszlopHelper> helperok = GlobalStatic.GetKuldemenyOszlopokSzerkezet();
                foreach (OszlopHelper helper in helperok)
                {
                    importSzerkezetOszlopLista.Add(helper);
                }
            }
        }

        /// <summary>
        /// Filled once, on first use, by the loader or the header check; ImportExcelOszlopok reads
        /// it.
        /// </summary>
        private void ImportOszlopListaFeltolt()
        {
            if (importOszlopLista == null)
            {
                importOszlopLista = new ObservableCollection<OszlopHelper>();
                IList<OszlopHelper> helperok = GlobalStatic.GetKuldemenyImportOszlopok();
                foreach (OszlopHelper helper in helperok)
                {
                    importOszlopLista.Add(helper);
                }
            }
        }

        /// <summary>
        /// Column id to type map, used only for XML import; ToDictionary throws if two columns
        /// share an id.
        /// </summary>
        private Dictionary<string, string> ImportExcelOszlopok() => importOszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);

        private void OszlopListaFeltolt(IList<OszlopHelper> oszlopok)
        {
            // The saved order wins unless its column count differs from the default list; then the
            // whole default list is used. Example: a saved order of 20 columns against a default
            // of 22 gives the default order of 22.
            oszlopLista = _mKuldImpSzerkUl == null ? new ObservableCollection<OszlopHelper>(oszlopok)
                : _mKuldImpSzerkUl.OszlopSorrend;

            // Ha valamiről lemaradtam, akkor azt is beleteszem
            if (oszlopLista.Count != oszlopok.Count)
            {
                oszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (OszlopHelper helper in oszlopok)
                {
                    oszlopLista.Add(helper);
                }
            }
            OnPropertyChanged("OszlopLista");
            // The list must not be empty, as First throws otherwise; the first column starts
            // selected.
            KivalasztottOszlop = oszlopLista.First();
        }

        /// <summary>
        /// A betöltés metódus, az Xml, CSV, Excel 97-2003 és Excel 2007 fájlok beimportálását végzi.
        /// </summary>
        private Exception KuldemenyBetoltes()
        {
            Exception voltHiba = null;

            // XML maps columns through the import column list, while CSV, XLS and XLSX map them
            // through the user's column order.
            ImportOszlopListaFeltolt();
            ImportHelper importHelper = new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), true);
            importHelper.ProgressRefresh += new ImportHelper.ProgressFrissitEventHandler(importHelper_ProgressRefresh);

            switch (allomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    // Xml fájl felolvasása
                    voltHiba = importHelper.LoadfromXML(FileNev, ImportExcelOszlopok(), out mdtAdatokBg, ImportTetelekTipusa.Kuldemeny);
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    // CSV fájl felolvasása
                    voltHiba = importHelper.LoadfromCSV(FileNev, ExcelOszlopok(), out mdtAdatokBg, ImportTetelekTipusa.Kuldemeny);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    // Excel 97-2003 fájl felolvasása
                    voltHiba = importHelper.LoadfromXLS(FileNev, ExcelOszlopok(), out mdtAdatokBg, ImportTetelekTipusa.Kuldemeny);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    // Excel 2007 fájl felolvasása
                    voltHiba = importHelper.LoadfromXLSX(FileNev, ExcelOszlopok(), out mdtAdatokBg, ImportTetelekTipusa.Kuldemeny);
                    break;
                default:
                    // An unrecognised extension yields an IOException, handled like a locked file.
                    voltHiba = new IOException(Lokalizacio.Instance.GetUIString("ERVENYTELEN_FAJL_FORMATUM"));
                    break;
            }

            // Copy counts are checked only when a table was produced.
            if (mdtAdatokBg != null)
            {
                // A fresh structure object is built here, only for the column name fallback.
                ImpSzerkezet oKuldImpSzerkUl = new ImpSzerkezet(ImportTipus.Kuldemeny, importSzerkezetOszlopLista, false);
                // Finds the first row whose copy count is above maxValue and returns its
                // zero-based index, or -1. If the named column is missing, the column mapped to
                // that name in the saved structure is used. Values that are not numbers are
                // ignored.
                Func<string, int, int> findMasolatSzamColumnNameIndex1 = (column, maxValue) =>
                {
                    // When the file uses other headers, the column mapped to this name in the
                    // saved structure is used instead.
                    if (!mdtAdatokBg.Columns.Contains(column))
                    {
                        column = oKuldImpSzerkUl.GetOszlopAzonosito(column);
                    }
                    if (!string.IsNullOrEmpty(column) && mdtAdatokBg.Columns.Contains(column))
                    {
                        for (int sor = 0; sor < mdtAdatokBg.Rows.Count; sor++)
                        {
                            int ertek = 0;
                            // Empty or non-numeric cells are skipped, so only parsable numbers
                            // over the limit count.
                            if (int.TryParse(mdtAdatokBg.Rows[sor][column].ToString(), out ertek))
                            {
                                if (ertek > maxValue)
                                {
                                    return sor;
                                }
                            }
                        }
                    }
                    return -1;
                };


                int nIdx = -1;
                // The copy count column is checked first, and only the first offending row is
                // reported. Example: 1200 in the fifth row gives index 4 and a message naming row
                // 5 and the limit 999.
                if (0 <= (nIdx = findMasolatSzamColumnNameIndex1("masolatok_szama", 999)))
                {
                    voltHiba = new IOException(string.Format(Lokalizacio.Instance.GetUIString("HIBAS_IMPORT_MASOLAT_DB"), nIdx + 1, 999));
                }
                else if (0 <= (nIdx = findMasolatSzamColumnNameIndex1("inverz_masolat", 999)))
                {
                    voltHiba = new IOException(string.Format(Lokalizacio.Instance.GetUIString("HIBAS_IMPORT_INVERZMASOLAT_DB"), nIdx + 1, 999));
                }
                else
                {
                    AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_BETOLTES"), 1));
                }
            }
            // Removing a new delegate instance works, because delegates compare equal by target
            // and method.
            importHelper.ProgressRefresh -= new ImportHelper.ProgressFrissitEventHandler(importHelper_ProgressRefresh);

            return voltHiba;
        }

        /// <summary>
        /// Forwards loader progress through the import worker, which raises ProgressChanged on the
        /// UI thread.
        /// </summary>
        private void importHelper_ProgressRefresh(object source, ProgressFrissitEventArgs e) => _importExportBackgroundWorker.ReportProgress(e.iPercent);

        /// <summary>
        /// Header check for the header worker: XML always passes, CSV and Excel files are checked
        /// by ImportHelper, and an unknown extension returns false.
        /// </summary>
        private bool FejlecEllenorzese()
        {
            bool fejlecOk = false;

            ImportOszlopListaFeltolt();
            ImportHelper importHelper = new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), true);
            importHelper.ProgressRefresh += new ImportHelper.ProgressFrissitEventHandler(importHelper_ProgressRefresh1);

            switch (allomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    // Xml fájl felolvasása
                    fejlecOk = true;
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    // CSV fájl felolvasása
                    fejlecOk = importHelper.HeaderCheckfromCSV(FileNev, ImportTetelekTipusa.Kuldemeny);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    // Excel 97-2003 fájl felolvasása
                    fejlecOk = importHelper.HeaderCheckfromXLS(FileNev, ImportTetelekTipusa.Kuldemeny);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    // Excel 2007 fájl felolvasása
                    fejlecOk = importHelper.HeaderCheckfromXLSX(FileNev, ImportTetelekTipusa.Kuldemeny);
                    break;
            }
            importHelper.ProgressRefresh -= new ImportHelper.ProgressFrissitEventHandler(importHelper_ProgressRefresh1);

            return fejlecOk;
        }

        /// <summary>
        /// Sets progress directly instead of through ReportProgress.
        /// </summary>
        private void importHelper_ProgressRefresh1(object source, ProgressFrissitEventArgs e) => CurrentProgress = e.iPercent;

        /// <summary>
        /// Column id to type map in the user's column order; ToDictionary throws on a duplicate id.
        /// </summary>
        private Dictionary<string, string> ExcelOszlopok() => oszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);

        /// <summary>
        /// Builds the export table with columns in the user's order and a one-based running number
        /// per row. It uses the shipment list when one was given, otherwise the search hits.
        /// </summary>
        private DataTable KuldemenyAdatok()
        {
            DataTable dt = new DataTable("export");
            foreach (OszlopHelper helper in oszlopLista)
            {
                dt.Columns.Add(helper.OszlopAzon);
            }
            if (_kuldemenyek != null)
            {
                int sorszam = 0;
                foreach (Kuldemeny k in _kuldemenyek)
                {
                    DataRow kuldemenyRow = dt.NewRow();
                    sorszam++;
                    k.FillExportDataRow(ref kuldemenyRow, sorszam);
                    dt.Rows.Add(kuldemenyRow);
                }
            }
            else
            {
                int sorszam = 0;
                foreach (KuldemenyTalalat k in _mKuldemenyTalalatok)
                {
                    DataRow kuldemenyRow = dt.NewRow();
                    sorszam++;
                    k.FillExportDataRow(ref kuldemenyRow, sorszam);
                    dt.Rows.Add(kuldemenyRow);
                }
            }
            return dt;
        }

        /// <summary>
        /// A mentés metódus, a kiválasztott fájlt elmenti Excel
        /// (97-2003 és 2007), CSV vagy XML fájlként.
        /// </summary>
        private Exception KuldemenyMentes()
        {
            Exception voltHiba = null;

            // Writer progress is reported through the worker, and the writer is released after the
            // switch.
            KuldemenyExp kuldExp = new KuldemenyExp(Lokalizacio.Instance.GetUIString("DOCWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"));
            kuldExp.ProgressFrissit += new KuldemenyExp.ProgressFrissitEventHandler(kuldemenyExp_ProgressFrissit);
            switch (allomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    voltHiba = kuldExp.MentesXML(KuldemenyAdatok(), FileNev, ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    voltHiba = kuldExp.MentesCSV(KuldemenyAdatok(), FileNev, ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    voltHiba = kuldExp.MentesXLS(KuldemenyAdatok(), FileNev, ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    voltHiba = kuldExp.MentesXLSX(KuldemenyAdatok(), FileNev, ExcelOszlopok());
                    break;
            }
            kuldExp.ProgressFrissit -= new KuldemenyExp.ProgressFrissitEventHandler(kuldemenyExp_ProgressFrissit);
            kuldExp.Felszabadit();
            return voltHiba;
        }

        /// <summary>
        /// Forwards writer progress through the import worker.
        /// </summary>
        private void kuldemenyExp_ProgressFrissit(object sender, ProgressFrissitEventArgs e) => _importExportBackgroundWorker.ReportProgress(e.iPercent);

        /// <summary>
        /// Shows the detailed error window for load errors in manual import that are not
        /// IOException.
        /// </summary>
        private void HibaMegjelenit(Exception ex)
        {
            HibaWindowViewModel vm = new HibaWindowViewModel(ex);

            DialogParameters dialogParameters = new DialogParameters
            {
                Content = vm
            };
            App.Current.SharedDialogService.ShowWindow(dialogParameters, DialogWindowType.Hibajelzes, ProcessTheAnswer);
        }

        private void ProcessTheAnswer(WindowClosedEventArgs result)
        {
            bool? dialogResult = result.DialogResult;
            bool newDelivery = true;
            bool value = dialogResult.GetValueOrDefault() == newDelivery && dialogResult.HasValue;
        }

        /// <summary>
        /// Az importálás lebonyolításának feltételei vannak meghívva
        /// </summary>
        /// <returns>Akkor ad true-t, ha van fájl neve és a háttérThread nem dolgozik éppen.</returns>
        private bool ImportCanExecute() => !_importExportBackgroundWorker.IsBusy && IsReady && (IsSzerkezet || IsFejlec) && _vanSzabadRagszamTartomany;


        /// <summary>
        /// Export uses a save dialog that starts in the current or last export folder, with .xls as
        /// the default extension.
        /// </summary>
        private void TallozoExecute()
        {
            if (Export)
            {
                SaveFileDialog dialog = new SaveFileDialog
                {
                    InitialDirectory = Path.GetDirectoryName(!string.IsNullOrEmpty(mFileNev) ? mFileNev : _exportFileNev),
                    AddExtension = true,
                    ValidateNames = true,
                    DefaultExt = "xls",
                    Filter = " Excel állományok (*.xls)|*.xls|Excel állományok (*.xlsx)|*.xlsx|CSV állományok (*.csv)|*.csv|XML állományok (*.xml)|*.xml"
                };
                App.Current.SharedDialogService.ShowSaveFileDialog(dialog, ProcessSave);
            }
            else if (Import)
            {
                // Import restores the filter last picked, stored in the local database under
                // IMPORT_FILE_EXTENSION with 1 as the default.
                int filterIndex = 1;
                using (DataRepository.UnitOfWorkLocalDb _uofFilterIndex = new DataRepository.UnitOfWorkLocalDb())
                {
                    filterIndex = _uofFilterIndex.Beallitasok.GetErtek("IMPORT_FILE_EXTENSION", 1);
                }

                OpenFileDialog dialog = new OpenFileDialog
                {
                    InitialDirectory = Path.GetDirectoryName(!string.IsNullOrEmpty(mFileNev) ? mFileNev : _importFileNev),
                    CheckFileExists = true,
                    AddExtension = true,
                    CheckPathExists = true,
                    ValidateNames = true,
                    Multiselect = false,
                    DefaultExt = "",
                    Filter = " Excel állományok (*.xls)|*.xls|Excel állományok (*.xlsx)|*.xlsx|CSV állományok (*.csv)|*.csv|XML állományok (*.xml)|*.xml",
                    FilterIndex = filterIndex
                };

                App.Current.SharedDialogService.ShowOpenDialog(dialog, ProcessOpen);
            }
        }

        /// <summary>
        /// Callback of the open dialog; cancelling leaves FileNev untouched.
        /// </summary>
        public void ProcessOpen(OpenFileDialog dialog, DialogResult res)
        {
            if (res == System.Windows.Forms.DialogResult.OK)
            {
                // Assigning the name validates it and starts the header check before the filter
                // choice is saved.
                FileNev = dialog.FileName;
                using (DataRepository.UnitOfWorkLocalDb _uofImportLastDialog = new DataRepository.UnitOfWorkLocalDb())
                {
                    _uofImportLastDialog.Beallitasok.InsertOrUpdate("IMPORT_FILE_EXTENSION", dialog.FilterIndex.ToString());
                    _uofImportLastDialog.Commit();
                }
            }
        }
        /// <summary>
        /// Callback of the save dialog; only OK changes FileNev.
        /// </summary>
        public void ProcessSave(SaveFileDialog dialog, DialogResult res)
        {
            if (res == System.Windows.Forms.DialogResult.OK)
            {
                FileNev = dialog.FileName;
            }
        }

        /// <summary>
        /// Maps the extension without regard to case. A name without an extension gives an empty
        /// string and UNKNOW; only a null name returns without change.
        /// </summary>
        private void TipusBeallitas(string filename)
        {
            string kiterjesztes = Path.GetExtension(filename);
            if (kiterjesztes == null)
            {
                return;
            }
            switch (kiterjesztes.ToUpper())
            {
                case ".XLS":
                    allomanyTipus = GlobalStatic.KivalaszthatoTipus.XLS;
                    break;
                case ".XLSX":
                    allomanyTipus = GlobalStatic.KivalaszthatoTipus.XLSX;
                    break;
                case ".XML":
                    allomanyTipus = GlobalStatic.KivalaszthatoTipus.XML;
                    break;
                case ".CSV":
                    allomanyTipus = GlobalStatic.KivalaszthatoTipus.CSV;
                    break;
                default:
                    allomanyTipus = GlobalStatic.KivalaszthatoTipus.UNKNOW;
                    break;
            }
        }

        /// <summary>
        /// Exportnál az oszlopsorrendet jeleníti meg, importnál a szerkezet eseményt váltja ki
        /// </summary>
        private void SzerkezetExecute()
        {
            // Export opens the column order panel; import asks listeners to edit the saved
            // structure.
            if (Export)
            {
                IsOszlopSorrend = true;
            }
            else
            {
                OnSzerkezet(_mKuldImpSzerkUl);
            }
        }

        /// <summary>
        /// Structure editing needs an idle worker, a non-XML file name and manual mode; in import
        /// mode it is offered only when the header check failed.
        /// </summary>
        private bool SzerkezetCanExecute()
        {
            if (Export)
            {
                return !_importExportBackgroundWorker.IsBusy &&
                    allomanyTipus != GlobalStatic.KivalaszthatoTipus.XML &&
                    !string.IsNullOrEmpty(FileNev) && !AutoImport;
            }
            else
            {
                return !IsFejlec && !_importExportBackgroundWorker.IsBusy &&
                    !Export && allomanyTipus != GlobalStatic.KivalaszthatoTipus.XML &&
                    !string.IsNullOrEmpty(FileNev) && !AutoImport;
            }
        }
        #endregion [ Private methods ]
    }
}
