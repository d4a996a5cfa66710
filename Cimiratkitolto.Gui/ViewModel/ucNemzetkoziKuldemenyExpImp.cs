/*
 * Exports international shipment lists to XLS, XLSX, CSV or XML files, and loads such files back
 * into a DataTable, either one file on demand or in an automatic loop that watches a folder.
 * Setting FileNev picks the file type from the extension and, for a plain import, starts a header
 * check on _workerfejlechez. The import and export commands run ImportExportVegrehajtasa on
 * _importExportBackgroundWorker, which returns a list holding an exception and a table to
 * ImportExportBackgroundWorkerBefejezve; that handler then shows a dialog or raises an event such
 * as KuldemenyImportProcessEnd. The automatic loop takes the input folder's files oldest first,
 * sets FileNev, starts the import worker through the UI dispatcher and blocks on
 * evtAutoImportFinished. AutomatikusImportVege moves the file to the output or error folder and
 * releases the loop. State is shared across threads: allomanyTipus, mdtAdatokBg, _colRendben, and
 * the folder fields.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Input;
using System.Drawing.Printing;
using Telerik.Windows.Controls;
using System.Windows.Forms;
using Cimiratkitolto.Logic;
using System.Collections;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Gui.ViewModel.Kereses;
using Cimiratkitolto.Logic.Cimirat.Nemzetkozi;
using Cimiratkitolto.Model;
using MvvmValidation;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// There are two construction modes. The first takes a shipment list and a register and works
    /// in export or import mode, with a saved import structure and the automatic loop. The second
    /// takes search hits and works in export mode only, with no structure object and no import
    /// command.
    /// </summary>
    internal class ucNemzetkoziKuldemenyExpImp : ViewModelBase
    {
        /// <summary>
        /// Carries the structure object sent with the Szerkezet event, so a listener can edit the
        /// import column mapping.
        /// </summary>
        public class KuldImpSzerkezetEventArgs : EventArgs
        {
            public ImpSzerkezet KuldemenyImportSzerkezet;
            public KuldImpSzerkezetEventArgs(ImpSzerkezet kuldemenyImportSzerkezet)
            {
                this.KuldemenyImportSzerkezet = kuldemenyImportSzerkezet;
            }
        }
        /// <summary>
        /// Signature of the Szerkezet event raised by OnSzerkezet.
        /// </summary>
        public delegate void KuldemenyImportSzerkezetEventHandler(object source, KuldImpSzerkezetEventArgs e);

        /// <summary>
        /// Signature of KuldemenyImportProcessEnd, which passes the loaded table to the listener.
        /// </summary>
        public delegate void KuldemenyImportProcessEndEventHandler(object source, KuldImpProcessEndEventArgs e);
        /// <summary>
        /// dtKuldemenyAdatok is null when the process ends after a file-open error dialog.
        /// </summary>
        public class KuldImpProcessEndEventArgs : EventArgs
        {
            public DataTable dtKuldemenyAdatok;
            public KuldImpProcessEndEventArgs(DataTable dtkuldemenyadatok)
            {
                this.dtKuldemenyAdatok = dtkuldemenyadatok;
            }
        }

        /// <summary>
        /// Created only by the first constructor. With the search-hit constructor it stays null, so
        /// ImportCommand returns null.
        /// </summary>
        private readonly RelayCommand _importCommand;

        /// <summary>
        /// Names of bound fields that currently fail validation. IsReady is true only while this
        /// list is empty. The only name this class adds is "FileNev".
        /// </summary>
        private readonly List<string> _colRendben = new List<string>();

        /// <summary>
        /// Saved export and import file names, read from the structure object. The file dialogs use
        /// their folders when FileNev is empty.
        /// </summary>
        private readonly string _exportFileNev;
        private readonly string _importFileNev;
        /// <summary>
        /// Cleared at construction when App.Current.RagszamEllenorzes fails. It never becomes true
        /// again, so ImportCanExecute stays false for the life of this instance.
        /// </summary>
        private readonly bool _vanSzabadRagszamTartomany = true;

        /// <summary>
        /// Null with the search-hit constructor. That makes OszlopListaFeltolt use the default
        /// column order and makes RendbenCommand skip saving.
        /// </summary>
        private readonly ImpSzerkezet _mKuldImpSzerkUl;

        /// <summary>
        /// Exactly one of these two lists is non-null, depending on the constructor.
        /// KuldemenyAdatok chooses its source by testing _kuldemenyek.
        /// </summary>
        private readonly IList<NemzetkoziKuldemenyTalalat> _mKuldemenyTalalatok;
        private readonly IList<NemzetkoziKuldemeny> _kuldemenyek;
        private readonly NemzetkoziFeladojegyzek _feladojegyzek;
        /// <summary>
        /// Runs one import or export through ImportExportVegrehajtasa. _workerfejlechez runs only
        /// the header check, so both can be busy at the same time.
        /// </summary>
        private readonly BackgroundWorker _importExportBackgroundWorker;
        private readonly BackgroundWorker _workerfejlechez;

        /// <summary>
        /// Filled once by ImportMunkakonyvtarakBeallitasa on the first run of the automatic loop.
        /// AutomatikusImportVege reads them to move processed files.
        /// </summary>
        private string _autoImportBemenetiMappa;
        private string _autoImportHibaMappa;
        private string _autoImportKimenetiMappa;
        private bool _autoImportFolyamatban = false;
        private string _autoImportLog;
        private string _autoImportCommandText = string.Empty;
        /// <summary>
        /// Set when FileNev changes while a header check is still running. The completion handler
        /// then starts one more check for the new file.
        /// </summary>
        private bool _fejlecUjraEllenorzes = false;

        /// <summary>
        /// Set by TipusBeallitas whenever FileNev changes. It decides which loader, header check or
        /// writer is used.
        /// </summary>
        private GlobalStatic.KivalaszthatoTipus allomanyTipus;
        /// <summary>
        /// mdtAdatokBg is written by the loaders on the worker thread through an out argument.
        /// mdtKuldemenyAdatok receives it on the UI thread in the completion handler, and
        /// OnProcessEnd hands it on.
        /// </summary>
        private DataTable mdtAdatokBg;
        private DataTable mdtKuldemenyAdatok;

        /// <summary>
        /// exportImport true starts in export mode and false starts in import mode. The saved
        /// structure and the column order are loaded before the constructor returns.
        /// </summary>
        public ucNemzetkoziKuldemenyExpImp(IList<NemzetkoziKuldemeny> kuldemenyek, NemzetkoziFeladojegyzek pFeladojegyzek, bool exportImport)
            : base(false)
        {
            // FileNev is required. The FileNev setter re-runs this rule and keeps _colRendben in
            // step with the result.
            Validator.AddRule(() => FileNev, () => RuleResult.Assert(!String.IsNullOrEmpty(FileNev), Lokalizacio.Instance.GetUIString("FIELDREQUIRED")));
            this._feladojegyzek = pFeladojegyzek;
            this._importExportBackgroundWorker = new BackgroundWorker();
            this._workerfejlechez = new BackgroundWorker();
            this._importExportBackgroundWorker.WorkerSupportsCancellation = true;
            this._workerfejlechez.WorkerSupportsCancellation = true;
            this._autoImportCommandText = Lokalizacio.Instance.GetUIString("START");
            this.IsLathatoExport = exportImport;
            this.IsLathatoImport = !exportImport;
            this.IsLathatoWCIKImport = !exportImport;
            this.IsEditalhatoFileNev = false;
            // A failed check leaves _vanSzabadRagszamTartomany false, which keeps the import
            // command disabled.
            if (!App.Current.RagszamEllenorzes(false, true, 1, 2))
                _vanSzabadRagszamTartomany = false;
            // The Export and Import setters also clear FileNev when the value changes.
            if (exportImport)
                this.Export = true;
            else
                this.Import = true;
            // The IsReady setter only raises a change notification. The value itself is always
            // computed from _colRendben.
            this.IsReady = true;
            this._kuldemenyek = kuldemenyek;
            this._mKuldemenyTalalatok = null;
            this.IsFejlec = true;

            // In automatic mode one button both starts and stops the folder loop, and the button
            // text reflects the state. In other modes each press runs a single import.
            this._importCommand = new RelayCommand(() =>
            {
                if ((this.autoImport))
                {
                    if (AutoImportFolyamatban)
                    {
                        this.AutoImportCommandText = Lokalizacio.Instance.GetUIString("LEALLITAS_FOLYAMATBAN");
                        // This only requests cancellation. AutoImportWorkerCompleted clears the
                        // running flag, restores the text and re-enables the menu once the loop
                        // has actually ended.
                        this.StopAutoImportWorker();
                    }
                    else
                    {
                        // StartAutoImportWorker returns false while a previous loop is still busy
                        // or still cancelling. In that case the UI state is left unchanged.
                        if (this.StartAutoImportWorker())
                        {
                            AutoImportFolyamatban = true;
                            App.Current.SetEngedelyezettMenu(false);
                            this.AutoImportCommandText = Lokalizacio.Instance.GetUIString("STOP");
                            this.AddAiLog(Lokalizacio.Instance.GetUIString("AUTO_IMP_START"));
                        }
                    }
                }
                else
                    this._importExportBackgroundWorker.RunWorkerAsync();
            }, () => (this.autoImport) || this.ImportCanExecute());
            // Both workers report to the same ProgressChanged handler, so CurrentProgress shows
            // whichever of them is reporting.
            this._importExportBackgroundWorker.DoWork += new DoWorkEventHandler(ImportExportVegrehajtasa);
            this._importExportBackgroundWorker.ProgressChanged += new ProgressChangedEventHandler(ProgressChanged);
            this._importExportBackgroundWorker.WorkerReportsProgress = true;
            this._importExportBackgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(ImportExportBackgroundWorkerBefejezve);
            this._workerfejlechez.DoWork += new DoWorkEventHandler(DoWorkfejlechez);
            this._workerfejlechez.ProgressChanged += new ProgressChangedEventHandler(ProgressChanged);
            this._workerfejlechez.WorkerReportsProgress = true;
            this._workerfejlechez.RunWorkerCompleted += new RunWorkerCompletedEventHandler(worker_RunWorkerCompletedfejlechez);

            // The structure column lists must exist before ImpSzerkezet is built, because the
            // structure is built from them. WCIKImport is still false at this point.
            ImportSzerkezetOszlopListaFeltolt();
            ImportSzerkezetOszlopListaFeltolt_WCIK();
            this._mKuldImpSzerkUl = new ImpSzerkezet(ImpSzerkezet.ImportTipus.NemzetkoziKuldemeny, importSzerkezetOszlopLista, WCIKImport);
            IsSzerkezet = this._mKuldImpSzerkUl.IsMentettSzerkezet;
            this._exportFileNev = this._mKuldImpSzerkUl.MentettEXPFileName;
            this._importFileNev = this._mKuldImpSzerkUl.MentettIMPFileName;

            // Runs after _mKuldImpSzerkUl is set, so a saved column order can be used.
            OszlopListaFeltolt(GlobalStatic.GetNemzetkoziKuldemenyOszlopok());
        }

        /// <summary>
        /// Export-only construction for search hits. It has no structure object, no range check and
        /// no automatic loop, and _kuldemenyek stays null.
        /// </summary>
        public ucNemzetkoziKuldemenyExpImp(IList<NemzetkoziKuldemenyTalalat> kuldemenyek)
            : base(false)
        {
            Validator.AddRule(() => FileNev, () => RuleResult.Assert(!String.IsNullOrEmpty(FileNev),
                Lokalizacio.Instance.GetUIString("FIELDREQUIRED")));
            this._importExportBackgroundWorker = new BackgroundWorker { WorkerSupportsCancellation = true };
            this._workerfejlechez = new BackgroundWorker();
            this.IsEditalhatoFileNev = false;
            this.Export = true;
            this.IsLathatoExport = true;
            this.IsLathatoImport = false;
            this.IsLathatoWCIKImport = false;
            this.IsReady = true;
            this._kuldemenyek = null;
            this._mKuldemenyTalalatok = kuldemenyek;
            this.IsFejlec = true;
            this._importExportBackgroundWorker.DoWork += new DoWorkEventHandler(ImportExportVegrehajtasa);
            this._importExportBackgroundWorker.ProgressChanged += new ProgressChangedEventHandler(ProgressChanged);
            this._importExportBackgroundWorker.WorkerReportsProgress = true;
            this._importExportBackgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(ImportExportBackgroundWorkerBefejezve);
            this._workerfejlechez.DoWork += new DoWorkEventHandler(DoWorkfejlechez);
            this._workerfejlechez.ProgressChanged += new ProgressChangedEventHandler(ProgressChanged);
            this._workerfejlechez.WorkerReportsProgress = true;
            this._workerfejlechez.RunWorkerCompleted += new RunWorkerCompletedEventHandler(worker_RunWorkerCompletedfejlechez);
            // _mKuldImpSzerkUl is null here, so the default column order from the argument is
            // always used.
            OszlopListaFeltolt(GlobalStatic.GetNemzetkoziKuldemenyOszlopok());
        }

        /// <summary>
        /// While true, the FileNev setter skips the header check, because the loop sets FileNev
        /// from its own thread for every file.
        /// </summary>
        public bool AutoImportFolyamatban
        {
            get { return this._autoImportFolyamatban; }
            set
            {
                if (_autoImportFolyamatban != value)
                {
                    this._autoImportFolyamatban = value;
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

        private int currentProgress;
        /// <summary>
        /// Holds the last percentage reported by a worker or loader. It is reset to 0 on errors and
        /// before the Visszalepes, Megsem and process-end events are raised.
        /// </summary>
        public int CurrentProgress
        {
            get { return currentProgress; }
            private set
            {
                if (currentProgress != value)
                {
                    currentProgress = value;
                    OnPropertyChanged("CurrentProgress");
                }
            }
        }

        public bool IsReady
        {
            get
            {
                return this._colRendben.Count == 0;
            }
            // The value passed in is ignored. Callers only use this setter to push a re-read of
            // the computed value.
            private set
            {
                OnPropertyChanged("IsReady");
            }
        }

        /// <summary>
        /// Newest entry first, because AddAiLog prepends each line.
        /// </summary>
        public string AutoImportLog
        {
            get { return _autoImportLog; }
            set
            {
                _autoImportLog = value;
                OnPropertyChanged("AutoImportLog");
            }
        }

        #region bindable properties

        private bool isSzerkezet;
        public bool IsSzerkezet
        {
            get { return isSzerkezet; }
            private set
            {
                isSzerkezet = value;
                OnPropertyChanged("IsSzerkezet");
            }
        }

        private bool isFejlec;
        public bool IsFejlec
        {
            get { return isFejlec; }
            private set
            {
                isFejlec = value;
                OnPropertyChanged("IsFejlec");
            }
        }

        public string SorrendTitle
        {
            get { return Lokalizacio.Instance.GetUIString("KULDEXPTITLE"); }
        }

        public string ExpImpTitle
        {
            get
            {
                if (!Export)
                    return Lokalizacio.Instance.GetUIString("KULDIMPORTTITLE");
                else
                    return Lokalizacio.Instance.GetUIString("KULDEXPORTTITLE");
            }
        }

        private bool isOszlopSorrend;
        public bool IsOszlopSorrend
        {
            get { return isOszlopSorrend; }
            set { isOszlopSorrend = value; OnPropertyChanged("IsOszlopSorrend"); }
        }

        private bool export;
        /// <summary>
        /// The FileNev setter runs first and clears the name while the old mode is still in force,
        /// so a changed mode always starts with no file and not ready.
        /// </summary>
        public bool Export
        {
            get { return export; }
            set 
            {
                if (export != value)
                    this.FileNev = "";
                export = value; 
                OnPropertyChanged("Export");
                if (export)
                    this.IsLathatoExportButton = true;
                else
                    this.IsLathatoExportButton = false;
            }
        }

        private bool import;
        /// <summary>
        /// Clears FileNev on change and always hides the export button.
        /// </summary>
        public bool Import
        {
            get { return import; }
            set 
            {
                if (import != value)
                    this.FileNev = "";
                import = value;
                OnPropertyChanged("Export");
                if (import)
                    this.IsLathatoExportButton = false;
                else
                    this.IsLathatoExportButton = false;
            }
        }

        private bool WCIKimport;

        public bool WCIKImport
        {
            get { return WCIKimport; }
            set
            {
                if (WCIKimport != value)
                    this.FileNev = "";
                WCIKimport = value;
                OnPropertyChanged("Export");
                if (WCIKimport)
                    this.IsLathatoExportButton = false;
                else
                    this.IsLathatoExportButton = false;
            }
        }
        private bool autoImport;
        /// <summary>
        /// Switching the mode clears FileNev. Switching it on also hides the export button.
        /// </summary>
        public bool AutoImport
        {
            get { return autoImport; }
            set
            {
                if (autoImport != value)
                    FileNev = "";
                this.autoImport = value;
                OnPropertyChanged("AutoImport");
                if (autoImport)
                {
                    this.IsLathatoExportButton = false;
                }
            }
        }

        private bool isLathatoExportButton;
        public bool IsLathatoExportButton
        {
            get { return this.isLathatoExportButton; }
            private set
            {
                isLathatoExportButton = value;
                OnPropertyChanged("IsLathatoExportButton");
            }
        }

        private bool isLathatoExport;
        public bool IsLathatoExport
        {
            get { return isLathatoExport; }
            private set
            {
                isLathatoExport = value;
                OnPropertyChanged("IsLathatoExport");
            }
        }

        private bool isLathatoImport;
        public bool IsLathatoImport
        {
            get { return isLathatoImport; }
            private set
            {
                isLathatoImport = value;
                OnPropertyChanged("IsLathatoImport");
            }
        }

        private bool isLathatoWCIKImport;

        public bool IsLathatoWCIKImport
        {
            get { return isLathatoWCIKImport; }
            private set
            {
                isLathatoWCIKImport = value;
                OnPropertyChanged("IsLathatoWCIKImport");
            }
        }

        private string mFileNev;
        /// <summary>
        /// The steps run in order: drop the old validation mark, store the value, re-validate, set
        /// allomanyTipus from the extension, and notify. A header check then starts only in plain
        /// import mode with a non-empty name and no automatic loop running. If a check is already
        /// running, the rerun flag is set instead.
        /// </summary>
        public string FileNev
        {
            get { return this.mFileNev; }
            set
            {
                this._colRendben.Remove("FileNev");
                this.mFileNev = value;
                if (!Validator.Validate(() => FileNev).IsValid)
                    this._colRendben.Add("FileNev");
                // Runs for an empty name too. GetExtension then returns an empty string, which
                // maps to UNKNOW.
                TipusBeallitas(this.mFileNev);
                OnPropertyChanged("IsReady");
                OnPropertyChanged("FileNev");
                if (!this.Export && !this.WCIKimport && !String.IsNullOrEmpty(this.mFileNev) && !AutoImportFolyamatban)
                {
                    if (this._workerfejlechez.IsBusy)
                        this._fejlecUjraEllenorzes = true;
                    else
                        this._workerfejlechez.RunWorkerAsync();
                }
            }
        }

        private bool isEditalhatoFileNev;
        public bool IsEditalhatoFileNev
        {
            get
            {
                return isEditalhatoFileNev;
            }
            private set
            {
                this.isEditalhatoFileNev = value;
                OnPropertyChanged("IsEditalhatoFileNev");
            }
        }

        /// <summary>
        /// a bindolhato viewmodel
        /// </summary>
        public ucNemzetkoziKuldemenyExpImp OszlopSorrendDataContext { get { return this; } }

        private OszlopHelper kivalasztottOszlop;
        public OszlopHelper KivalasztottOszlop
        {
            get { return this.kivalasztottOszlop; }
            set { kivalasztottOszlop = value; OnPropertyChanged("KivalasztottOszlop"); }
        }

        private ObservableCollection<OszlopHelper> oszlopLista;
        public ObservableCollection<OszlopHelper> OszlopLista
        {
            get { return oszlopLista; }
            set { oszlopLista = value; OnPropertyChanged("OszlopLista"); }
        }

        private ObservableCollection<OszlopHelper> oszlopLista_WCIK;
        #endregion

        #region commands
        /// <summary>
        /// Browsing is allowed when the form is valid or no file is chosen yet, but never while an
        /// import or export runs.
        /// </summary>
        private RelayCommand tallozoCommand;
        public RelayCommand TallozoCommand
        {
            get
            {
                return tallozoCommand ??
                    (tallozoCommand = new RelayCommand(TallozoExecute, () => (IsReady || String.IsNullOrEmpty(FileNev)) && !this._importExportBackgroundWorker.IsBusy));
            }
        }

        public RelayCommand ImportCommand
        {
            get
            {
                return this._importCommand;
            }
        }

        /// <summary>
        /// Enabled only when no import or export is running and a valid file name is set.
        /// </summary>
        private RelayCommand exportCommand;
        public RelayCommand ExportCommand
        {
            get
            {
                return exportCommand ??
                    (exportCommand = new RelayCommand(() =>
                    {
                        this._importExportBackgroundWorker.RunWorkerAsync();
                    }, () => (!this._importExportBackgroundWorker.IsBusy && IsReady)));
            }
        }

        /// <summary>
        /// Closes the column-order panel. When a structure object exists, it also saves the current
        /// column order and file name through it.
        /// </summary>
        private RelayCommand rendbenCommand;
        public RelayCommand RendbenCommand
        {
            get
            {
                if (rendbenCommand == null)
                {
                    rendbenCommand = new RelayCommand(() =>
                    {
                        this.IsOszlopSorrend = false;
                        if (this._mKuldImpSzerkUl != null)
                        {
                            ImpSzerkezet.ExpOszlopSorrendMent(ImpSzerkezet.ImportTipus.NemzetkoziKuldemeny, this.oszlopLista);
                            this._mKuldImpSzerkUl.KuldemenyExpFileNevMent(this.mFileNev);
                        }
                    }, () => { return true; });
                }
                return rendbenCommand;
            }
        }

        /// <summary>
        /// Going back is blocked while the worker runs. OnVisszalepes only acts when the event has
        /// a listener.
        /// </summary>
        private RelayCommand visszaCommand;
        public RelayCommand VisszaCommand
        {
            get
            {
                return visszaCommand ??
                    (visszaCommand = new RelayCommand(OnVisszalepes, () => !this._importExportBackgroundWorker.IsBusy));
            }
        }

        /// <summary>
        /// FelCommand and LeCommand need a selected column. Mozgat ignores moves past either end.
        /// </summary>
        private RelayCommand felCommand;
        public RelayCommand FelCommand
        {
            get
            {
                return felCommand ??
                    (felCommand = new RelayCommand(() => { Mozgat(true); }, () => { return this.kivalasztottOszlop != null; }));
            }
        }

        private RelayCommand leCommand;
        public RelayCommand LeCommand
        {
            get
            {
                return leCommand ??
                    (leCommand = new RelayCommand(() => { Mozgat(false); }, () => { return this.kivalasztottOszlop != null; }));
            }
        }

        /// <summary>
        /// Created lazily with SzerkezetCanExecute as its guard, so the command is re-evaluated
        /// through the usual command requery.
        /// </summary>
        private RelayCommand szerkezetCommand;
        public RelayCommand SzerkezetCommand
        {
            get
            {
                if (szerkezetCommand == null)
                {
                    szerkezetCommand = new RelayCommand(this.SzerkezetExecute, this.SzerkezetCanExecute);
                }
                return szerkezetCommand;
            }
        }

        #endregion
        #region Autoimport
        /// <summary>
        /// Signalled means no file from the loop is being processed. It starts signalled. The loop
        /// resets it before starting an import, and AutomatikusImportVege sets it again.
        /// </summary>
        private ManualResetEvent evtAutoImportFinished = new ManualResetEvent(true);
        /// <summary>
        /// Its handlers are attached once, on the first start. bAutoImportWorkerInitialized guards
        /// against attaching them twice.
        /// </summary>
        private BackgroundWorker AutoImportWorker = new BackgroundWorker();
        private bool bAutoImportWorkerInitialized = false;

        /// <summary>
        /// Created on first use and shared by both settings properties below. Each of those
        /// properties is also read only once and then cached.
        /// </summary>
        private BeallitasokManager _mBeallitasokManager;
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

        /// <summary>
        /// Returns true only when a new loop was started. The event is set before starting, so the
        /// loop's first wait returns at once.
        /// </summary>
        private bool StartAutoImportWorker()
        {
            bool bSikeres = false;
            if (!bAutoImportWorkerInitialized)
            {
                AutoImportWorker.WorkerReportsProgress = false;
                AutoImportWorker.WorkerSupportsCancellation = true;
                AutoImportWorker.DoWork += new DoWorkEventHandler(DoAutoImportWorker);
                AutoImportWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(AutoImportWorkerCompleted);
                bAutoImportWorkerInitialized = true;
            }

            // A worker that is still cancelling counts as unavailable. The caller has to press
            // again after the completed handler has run.
            if (!AutoImportWorker.IsBusy && !AutoImportWorker.CancellationPending)
            {
                evtAutoImportFinished.Set();
                AutoImportWorker.RunWorkerAsync();
                bSikeres = true;
            }
            return bSikeres;
        }
        /// <summary>
        /// Does nothing if the worker was never started or a cancellation is already pending.
        /// </summary>
        private void StopAutoImportWorker()
        {
            if (bAutoImportWorkerInitialized)
            {
                if ((AutoImportWorker.IsBusy) && (AutoImportWorker.WorkerSupportsCancellation) && (!AutoImportWorker.CancellationPending))
                {
                    AutoImportWorker.CancelAsync();
                }
            }
        }
        /// <summary>
        /// Background loop. It first resolves the folders, then repeatedly lists the input folder
        /// and handles its files oldest first, pausing one second between passes. A file found
        /// while the import worker is busy is skipped and picked up on a later pass, as long as it
        /// is still in the folder. Cancellation is checked between passes and every five seconds
        /// during waits.
        /// </summary>
        private void DoAutoImportWorker(object sender, DoWorkEventArgs eventArgs)
        {
            BackgroundWorker worker = sender as BackgroundWorker;

            try
            {
                // The folders are resolved once per instance. Later starts reuse the stored paths.
                if (String.IsNullOrEmpty(_autoImportBemenetiMappa))
                {
                    ImportMunkakonyvtarakBeallitasa();
                }

                while (true)
                {
                    if (worker.CancellationPending)
                    {
                        eventArgs.Cancel = true;
                        break;
                    }
                    else
                    {
                        // Lists only top-level files. If the folder is missing, GetFiles throws,
                        // and the catch below ends the loop.
                        var listFile = Directory.GetFiles(_autoImportBemenetiMappa).Select(x => new FileInfo(x)).ToList();
                        if ((listFile != null) && (listFile.Count > 0))
                        {
                            // Sorting by last write time handles the oldest file first. For
                            // example, files written at 10:00 and 09:00 run in the order 09:00,
                            // then 10:00.
                            listFile = listFile.OrderBy(x => x.LastWriteTime).ToList();
                            foreach (var file in listFile)
                            {
                                if ((!_importExportBackgroundWorker.IsBusy) && (!_importExportBackgroundWorker.CancellationPending))
                                {
                                    // Waits for the previous file to finish. The five-second
                                    // timeout lets a stop request be noticed.
                                    while (!evtAutoImportFinished.WaitOne(5000))
                                    {
                                        if (worker.CancellationPending)
                                        {
                                            eventArgs.Cancel = true;
                                            // The exception leaves both nested loops at once. The
                                            // catch below only logs it, and the completed handler
                                            // then restores the UI.
                                            throw new Exception("Várakozás közben leállítási parancs érkezett!");
                                        }
                                    }
                                    // Runs on this worker thread. The setter skips the header
                                    // check because the loop is running, but it still sets
                                    // allomanyTipus for the loader.
                                    FileNev = file.FullName;
                                    AddAiLog(String.Format(Lokalizacio.Instance.GetUIString("AUTO_IMP_FILE_START"), FileNev));
                                    // Reset before the import starts, so the next wait blocks
                                    // until AutomatikusImportVege sets the event.
                                    evtAutoImportFinished.Reset();
                                    // Invoke runs on the UI thread and waits there. The import
                                    // worker is therefore started from the UI thread, and its
                                    // completion handler runs there as well.
                                    App.Current.Dispatcher.Invoke(new System.Action(() => { this._importExportBackgroundWorker.RunWorkerAsync(); }));
                                    while (!evtAutoImportFinished.WaitOne(5000))
                                    {
                                        if (worker.CancellationPending)
                                        {
                                            eventArgs.Cancel = true;
                                            throw new Exception("Várakozás közben (import indítása után) leállítási parancs érkezett!");
                                        }
                                    }
                                }
                            }
                        }
                    }
                    // Pause between passes over the folder, including passes that found no files.
                    Thread.Sleep(1000);
                }

            }
            catch (Exception e)
            {
                // Any failure ends the loop for good. The user restarts it with the command.
                Logolas.Instance.Error("AutoImportWorker hiba!", e);
            }
        }

        /// <summary>
        /// Runs on the thread that started the worker after the loop ends, whether it was cancelled
        /// or failed. It restores the button text, the flag and the menu.
        /// </summary>
        private void AutoImportWorkerCompleted(object sender, RunWorkerCompletedEventArgs eventArgs)
        {
            this.AutoImportFolyamatban = false;
            this.AutoImportCommandText = Lokalizacio.Instance.GetUIString("START");
            this.AddAiLog(Lokalizacio.Instance.GetUIString("AUTO_IMP_STOP"));
            App.Current.SetEngedelyezettMenu(true);
        }

        /// <summary>
        /// Prepends one timestamped line. For example, a log holding "A" becomes "&lt;now&gt; B", a
        /// line break, then "A". It is also called from worker threads, so the change notification
        /// can come from a background thread.
        /// </summary>
        internal void AddAiLog(string line)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine($"{DateTime.Now} {line}");
            sb.Append(this.AutoImportLog);
            this.AutoImportLog = sb.ToString();
        }

        /// <summary>
        /// The source path is built from the input folder and the file's name, so this relies on
        /// mFileNev naming a file in that folder, which holds for files set by the loop. In this
        /// class it is called only with false, after a load error. Setting the event at the end
        /// releases the loop for its next file.
        /// </summary>
        internal void AutomatikusImportVege(bool isSikeres, int pKuldemenyek, int pJavitott, int pTorolt)
        {
            FileInfo file = new FileInfo(this.mFileNev);
            if (isSikeres)
            {
                string cel = Path.Combine(_autoImportKimenetiMappa, file.Name);
                // File.Move throws when the target exists, so an earlier file with the same name
                // is deleted first.
                if (File.Exists(cel))
                {
                    File.Delete(cel);
                }
                File.Move(Path.Combine(_autoImportBemenetiMappa, file.Name), cel);
                AddAiLog(String.Format(Lokalizacio.Instance.GetUIString("AUTO_IMP_FILE_SUCCESS"), pKuldemenyek));
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_IMPORTALT"), pKuldemenyek));
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_JAVITOTT"), pJavitott));
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_TOROLT"), pTorolt));
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_FELADOJEGYZEK"), _feladojegyzek.KuldemenyekSzama));
            }
            else
            {
                // A file that can no longer be opened is left in the input folder. A later pass of
                // the loop will find it again.
                if (this.AllomanyMegnyithatoOlvasasra(this.mFileNev))
                {
                    string cel = Path.Combine(_autoImportHibaMappa, file.Name);
                    if (File.Exists(cel))
                    {
                        File.Delete(cel);
                    }
                    File.Move(Path.Combine(_autoImportBemenetiMappa, file.Name), cel);
                    AddAiLog(String.Format(Lokalizacio.Instance.GetUIString("AUTO_IMP_FILE_FAILED"), mFileNev));
                }
                else
                {
                    AddAiLog(String.Format(Lokalizacio.Instance.GetUIString("AUTO_IMP_FILE_READ_ERROR"), mFileNev));
                }
            }
            evtAutoImportFinished.Set();
        }

        /// <summary>
        /// When automatic printing is off, this only raises NyomtatasKesz. Otherwise it prints the
        /// register's own shipments whose Azonosito matches one in the argument, marks those as
        /// printed and saves the register. Errors are logged, not rethrown. In every case
        /// NyomtatasKesz is raised on the UI thread, provided it has a listener.
        /// </summary>
        internal void ImportCimiratNyomtatas(List<NemzetkoziKuldemeny> pKuldemenyek)
        {
            if (!mNyomtatasiBeallitasok.bAutomatikusNyomtatas)
            {
                this.OnNyomtatasCompleted();
                return;
            }
            try
            {
                QrKodManager _mQrKodManager = new QrKodManager(App.Current.QrCodeGenerateFunc);
                NemzetkoziCimiratManager cimiratManager = new NemzetkoziCimiratManager(_mQrKodManager, mNyomtatasiBeallitasok);
                PrinterSettings pSettingsCimirat = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.CimiratA4, cimiratManager.NyomtatasiBeallitasok);
                if (pSettingsCimirat == null)
                {
                    // The exception goes to the catch below. Nothing is printed, marked or saved.
                    throw new Exception("Nincsen kiválasztott nyomtató! (Cimirat A4)");
                }
                cimiratManager.CimiratNyomtatas(pSettingsCimirat, this._feladojegyzek.Kuldemenyek
                .Where(fk => pKuldemenyek.Any(pk => pk.Azonosito == fk.Azonosito))
                    .ToList());
                // The same filter runs again after printing has returned. Only then are the
                // statuses set and saved.
                foreach (var kuldi in this._feladojegyzek.Kuldemenyek
                    .Where(fk => pKuldemenyek.Any(pk => pk.Azonosito == fk.Azonosito))
                    .ToList())
                {
                    kuldi.CimiratStatusz = NemzetkoziKuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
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
        #endregion
        #region Private methods
        /// <summary>
        /// Creates any of the three configured folders that are missing, then stores their paths.
        /// Only the first missing folder is logged. For example, if the input folder exists and
        /// both others are missing, only the error folder's creation is logged, because isNewPath
        /// is already true when the output folder is checked.
        /// </summary>
        private void ImportMunkakonyvtarakBeallitasa()
        {
            bool isNewPath = false;
            AddAiLog(Lokalizacio.Instance.GetUIString("AUTO_IMP_MAPPA_ELLENORZES"));
            if (!Directory.Exists(mAlapbeallitasok.AutoImportBemMappa))
            {
                isNewPath = true;
                AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("MAPPA_LETREHOZASA"), mAlapbeallitasok.AutoImportBemMappa));
                Directory.CreateDirectory(mAlapbeallitasok.AutoImportBemMappa);
            }
            if (!Directory.Exists(mAlapbeallitasok.AutoImportHibaMappa))
            {
                if (!isNewPath)
                    AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("MAPPA_LETREHOZASA"), mAlapbeallitasok.AutoImportHibaMappa));
                Directory.CreateDirectory(mAlapbeallitasok.AutoImportHibaMappa);
                isNewPath = true;
            }
            if (!Directory.Exists(mAlapbeallitasok.AutoImportKimMappa))
            {
                if (!isNewPath)
                    AddAiLog(string.Format(Lokalizacio.Instance.GetUIString("MAPPA_LETREHOZASA"), mAlapbeallitasok.AutoImportKimMappa));
                Directory.CreateDirectory(mAlapbeallitasok.AutoImportKimMappa);
            }

            _autoImportBemenetiMappa = mAlapbeallitasok.AutoImportBemMappa;
            _autoImportKimenetiMappa = mAlapbeallitasok.AutoImportKimMappa;
            _autoImportHibaMappa = mAlapbeallitasok.AutoImportHibaMappa;
        }

        /// <summary>
        /// Runs on the worker thread. e.Result is a list of [exception or null, table or null], or
        /// only [IOException] after a file-open timeout. Export saves the file name and writes the
        /// file. Import waits until the file can be opened, then loads it. On cancellation this
        /// returns with no result, and the completion handler raises Megsem.
        /// </summary>
        private void ImportExportVegrehajtasa(object sender, DoWorkEventArgs e)
        {
            this.IsReady = false;
            List<object> results = new List<object>();

            if (this.export)
            {
                if (this._mKuldImpSzerkUl != null)
                {
                    this._mKuldImpSzerkUl.KuldemenyExpFileNevMent(this.mFileNev);
                }
                Exception ex = KuldemenyMentes();
                results.Add(ex);
                results.Add(null);
                e.Result = results;
            }
            else
            {
                // Back-off before giving up on a file that cannot be opened. The waits are 500,
                // 1000 and 2000 ms, and the counter goes from 2 to 4. After the third wait it
                // fails without a further check, so about 3.5 s pass in total.
                int errorCounter = 1;
                int sleepTime = 500;
                while (!AllomanyMegnyithatoOlvasasra(this.mFileNev))
                {
                    if (this._importExportBackgroundWorker.CancellationPending)
                        return;
                    errorCounter++;
                    Thread.Sleep(sleepTime);
                    sleepTime *= 2;
                    if (errorCounter >= 4)
                    {
                        // During cancellation the list stays empty. The completion handler treats
                        // an empty list as cancelled.
                        if (!this._importExportBackgroundWorker.CancellationPending)
                            results.Add(new IOException(Lokalizacio.Instance.GetUIString("FAJL_NYITAS_HIBA")));
                        e.Result = results;
                        return;
                    }
                }
                if (this._importExportBackgroundWorker.CancellationPending)
                    return;
                // Import is only reachable with the first constructor, so the structure object
                // exists here.
                this._mKuldImpSzerkUl.KuldemenyImpFileNevMent(this.mFileNev);
                Exception ex = KuldemenyBetoltes();
                if (this._importExportBackgroundWorker.CancellationPending)
                    e.Result = null;
                results.Add(ex);
                results.Add(mdtAdatokBg);
                e.Result = results;
            }
        }

        /// <summary>
        /// Opens the file read-only with no sharing and closes it again at once. Any exception
        /// counts as not openable, including the case where another process still holds the file.
        /// </summary>
        private bool AllomanyMegnyithatoOlvasasra(string fileName)
        {
            try
            {
                using (FileStream fs = File.Open(fileName, FileMode.Open, FileAccess.Read))
                {
                    return true;
                }
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Runs on the UI thread. An unhandled worker error is wrapped as [error, null]. A pending
        /// cancellation, a null result or an empty list raises Megsem. An IOException shows an
        /// alert, and closing it raises the process-end event with no table. Any other error goes
        /// to the loop or to the error window. A null error shows the export success dialog or
        /// raises process end with the loaded table.
        /// </summary>
        private void ImportExportBackgroundWorkerBefejezve(object sender, RunWorkerCompletedEventArgs e)
        {
            List<object> results = e.Error == null ? (List<object>)e.Result : new List<object> { e.Error, null };
            // Forces commands to re-query CanExecute, because the worker state changed without any
            // property notification.
            CommandManager.InvalidateRequerySuggested();
            if (!this._importExportBackgroundWorker.CancellationPending && results != null && results.Count > 0)
            {
                // The IOException path also catches the unknown-format and over-limit copy errors
                // from KuldemenyBetoltes, even while the loop is running.
                if (!(results[0] is IOException))
                {
                    Exception exception = (Exception)results.ElementAt(0);
                    this.mdtKuldemenyAdatok = (DataTable)results.ElementAt(1);
                    if (exception == null)
                    {
                        if (this.Export)
                        {
                            DialogParameters dp = new DialogParameters();
                            dp.Content = Lokalizacio.Instance.GetUIString("EXPORTSUCCESS");
                            // Closing this dialog calls ProcessTheAnswerSaved, which goes back
                            // through OnVisszalepes.
                            App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Information, ProcessTheAnswerSaved);
                        }
                        else
                        {
                            AddAiLog(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_FAJL_IMPORT"));
                            OnProcessEnd();
                        }
                    }
                    else if (AutoImportFolyamatban)
                    {
                        this.CurrentProgress = 0;
                        Logolas.Instance.Error("AutoImport fájl betöltési hiba!", exception);
                        // Moves the file to the error folder, or leaves it when it is unreadable,
                        // and releases the waiting loop.
                        AutomatikusImportVege(false, 0, 0, 0);
                    }
                    else
                    {
                        App.Current.ActivateMainWindow();
                        HibaMegjelenit(exception);
                        this.CurrentProgress = 0;
                    }
                }
                else
                {
                    DialogParameters dp = new DialogParameters();
                    // The localized message serves as a format string with the file name as
                    // argument {0}.
                    dp.Content = String.Format(((IOException)results[0]).Message, this.mFileNev);
                    dp.Header = Lokalizacio.Instance.GetUIString("HIBA");
                    App.Current.ActivateMainWindow();
                    App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, (WindowClosedEventArgs a) =>
                    {
                        this.mdtKuldemenyAdatok = null;
                        this.mdtAdatokBg = null;
                        OnProcessEnd();
                    });
                }
            }
            else
            {
                this.OnMegsem();
            }
        }

        /// <summary>
        /// Callback after the export success dialog closes. It clears the file and raises
        /// Visszalepes.
        /// </summary>
        public void ProcessTheAnswerSaved(WindowClosedEventArgs result)
        {
            OnVisszalepes();
        }

        /// <summary>
        /// Runs on _workerfejlechez. The result list holds one bool, the header check's outcome.
        /// </summary>
        private void DoWorkfejlechez(object sender, DoWorkEventArgs e)
        {
            this.IsReady = false;
            List<object> results = new List<object>();
            bool fejlecEllenorzesEredmenye = FejlecEllenorzese();
            results.Add(fejlecEllenorzesEredmenye);
            e.Result = results;
        }

        /// <summary>
        /// Stores the header result in IsFejlec, which ImportCanExecute and SzerkezetCanExecute
        /// use. If FileNev changed while the check ran, it checks once more, but only if the same
        /// conditions as in the FileNev setter still hold.
        /// </summary>
        private void worker_RunWorkerCompletedfejlechez(object sender, RunWorkerCompletedEventArgs e)
        {
            List<object> results = (List<object>)e.Result;
            CommandManager.InvalidateRequerySuggested();
            bool isMegfelelo = (bool)results.ElementAt(0);
            this.IsFejlec = isMegfelelo;
            if (this._fejlecUjraEllenorzes)
            {
                this._fejlecUjraEllenorzes = false;
                if (!this.Export && !this.WCIKimport && !String.IsNullOrEmpty(this.mFileNev) && !AutoImportFolyamatban)
                    this._workerfejlechez.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Shared by both workers. ReportProgress delivers the values on the thread that started
        /// the worker.
        /// </summary>
        private void ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            this.CurrentProgress = e.ProgressPercentage;
        }

        /// <summary>
        /// Re-reads IsMentettSzerkezet from the held structure object, so ImportCanExecute reflects
        /// a structure saved through that object.
        /// </summary>
        public void KuldemenyImportSzerkezetFelolvasasa()
        {
            this.IsSzerkezet = this._mKuldImpSzerkUl.IsMentettSzerkezet;
        }

        /// <summary>
        /// elem mozgatasa
        /// </summary>
        /// <param name="bFel">true ha felfele mozgat</param>
        private void Mozgat(bool bFel)
        {
            // Swaps the selected column with its neighbour. For example, with [A, B, C] and B
            // selected, moving up gives [B, A, C]. The selection is assigned again after Remove
            // and Insert so the moved item stays selected.
            if (this.kivalasztottOszlop != null && this.oszlopLista.Contains(this.kivalasztottOszlop))
            {
                OszlopHelper temp = this.kivalasztottOszlop;
                int index = oszlopLista.IndexOf(temp);
                if (bFel)
                {
                    if (index > 0)
                    {
                        oszlopLista.Remove(temp);
                        oszlopLista.Insert(index - 1, temp);
                    }
                }
                else
                {
                    if (index < (this.oszlopLista.Count - 1))
                    {
                        oszlopLista.Remove(temp);
                        oszlopLista.Insert(index + 1, temp);
                    }
                }

                this.KivalasztottOszlop = temp;
            }
        }

        private ObservableCollection<OszlopHelper> importSzerkezetOszlopLista_WCIK;
        /// <summary>
        /// Filled once from the global definitions. The constructor passes this list to the
        /// structure object, and KuldemenyBetoltes passes it to a fresh one.
        /// </summary>
        private void ImportSzerkezetOszlopListaFeltolt_WCIK()
        {
            if (this.importSzerkezetOszlopLista_WCIK == null)
            {
                this.importSzerkezetOszlopLista_WCIK = new ObservableCollection<OszlopHelper>();
                foreach (OszlopHelper oszlopHelper in GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet_WCIK())
                {
                    this.importSzerkezetOszlopLista_WCIK.Add(oszlopHelper);
                }
            }
        }

        private ObservableCollection<OszlopHelper> importSzerkezetOszlopLista;
        private void ImportSzerkezetOszlopListaFeltolt()
        {
            if (this.importSzerkezetOszlopLista == null)
            {
                this.importSzerkezetOszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (OszlopHelper oszlopHelper in GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet())
                {
                    this.importSzerkezetOszlopLista.Add(oszlopHelper);
                }
            }
        }

        private ObservableCollection<OszlopHelper> importOszlopLista;
        /// <summary>
        /// Column lists for the XML loaders. Both are filled lazily on the worker thread just
        /// before they are first used.
        /// </summary>
        private void ImportOszlopListaFeltolt()
        {
            if (this.importOszlopLista == null)
            {
                this.importOszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (OszlopHelper oszlopHelper in GlobalStatic.GetNemzetkoziKuldemenyImportOszlopok())
                {
                    this.importOszlopLista.Add(oszlopHelper);
                }
            }
        }

        private ObservableCollection<OszlopHelper> importOszlopLista_WCIK;
        private void ImportOszlopListaFeltolt_WCIK()
        {
            if (this.importOszlopLista_WCIK == null)
            {
                this.importOszlopLista_WCIK = new ObservableCollection<OszlopHelper>();
                foreach (OszlopHelper oszlopHelper in GlobalStatic.GetNemzetkoziKuldemenyImportOszlopok_WCIK())
                {
                    this.importOszlopLista_WCIK.Add(oszlopHelper);
                }
            }
        }

        /// <summary>
        /// Maps column id to column type. ToDictionary throws if two columns share an id.
        /// </summary>
        private Dictionary<string, string> ImportExcelOszlopok()
        {
            return this.importOszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
        }

        private Dictionary<string, string> ImportExcelOszlopok_WCIK()
        {
            return this.importOszlopLista_WCIK.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
        }

        /// <summary>
        /// Uses the saved order when a structure exists, otherwise the given defaults. A saved
        /// order whose count differs from the defaults is discarded; for example, 40 saved columns
        /// against 42 defaults gives the defaults. First throws on an empty list.
        /// </summary>
        private void OszlopListaFeltolt(IList<OszlopHelper> oszlopok)
        {
            this.oszlopLista = (this._mKuldImpSzerkUl != null) ? this._mKuldImpSzerkUl.OszlopSorrend : new ObservableCollection<OszlopHelper>(oszlopok);
            // The WCIK column list is always rebuilt from the global definitions and is never
            // reordered by the user.
            this.oszlopLista_WCIK = new ObservableCollection<OszlopHelper>();
            foreach (OszlopHelper oszlopHelper in GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet_WCIK())
            {
                this.oszlopLista_WCIK.Add(oszlopHelper);
            }

            if (this.oszlopLista.Count != oszlopok.Count)
            {
                this.oszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (OszlopHelper oszlopHelper in oszlopok)
                {
                    this.oszlopLista.Add(oszlopHelper);
                }
            }
            OnPropertyChanged("OszlopLista");
            this.KivalasztottOszlop = oszlopLista.First();
        }

        /// <summary>
        /// az adatok tablaba toltese
        /// </summary>
        /// <returns></returns>
        private Exception KuldemenyBetoltes()
        {
            // Runs on the worker thread. XML is read with the import column lists, while CSV, XLS
            // and XLSX are read with the export-order lists from ExcelOszlopok. An unknown type
            // returns an IOException and leaves mdtAdatokBg untouched.
            Exception ex = null;
            if (this.WCIKImport)
            {
                this.ImportOszlopListaFeltolt_WCIK();
            }
            else
            {
                this.ImportOszlopListaFeltolt();
            }

            // Progress from the loader goes through the import worker's ReportProgress to the UI.
            var importHelper = new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), true);
            importHelper.ProgressRefresh += new ImportHelper.ProgressFrissitEventHandler(importHelper_ProgressRefresh);
            switch (this.allomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    if (this.WCIKImport)
                    {
                        ex = importHelper.LoadfromWCIKImportXML(this.FileNev, this.ImportExcelOszlopok_WCIK(), out this.mdtAdatokBg, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    }
                    else
                    {
                        ex = importHelper.LoadfromXML(this.FileNev, this.ImportExcelOszlopok(), out this.mdtAdatokBg, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    }
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    if (this.WCIKImport)
                    {
                        ex = importHelper.LoadfromCSV(this.FileNev, this.ExcelOszlopok_WCIK(), out this.mdtAdatokBg, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    }
                    else
                    {
                        ex = importHelper.LoadfromCSV(this.FileNev, this.ExcelOszlopok(), out this.mdtAdatokBg, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    }
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    if (this.WCIKImport)
                    {
                        ex = importHelper.LoadfromXLS(this.FileNev, this.ExcelOszlopok_WCIK(), out this.mdtAdatokBg, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    }
                    else
                    {
                        ex = importHelper.LoadfromXLS(this.FileNev, this.ExcelOszlopok(), out this.mdtAdatokBg, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    }
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    if (this.WCIKImport)
                    {
                        ex = importHelper.LoadfromXLSX(this.FileNev, this.ExcelOszlopok_WCIK(), out this.mdtAdatokBg, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    }
                    else
                    {
                        ex = importHelper.LoadfromXLSX(this.FileNev, this.ExcelOszlopok(), out this.mdtAdatokBg, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    }
                    break;
                default:
                    ex = new IOException(Lokalizacio.Instance.GetUIString("ERVENYTELEN_FAJL_FORMATUM"));
                    break;
            }

            if (this.mdtAdatokBg != null)
            {
                // A fresh structure object that maps a column name to the column id used in the
                // loaded table.
                ImpSzerkezet oKuldImpSzerkUl;
                if (this.WCIKImport)
                {
                    oKuldImpSzerkUl = new ImpSzerkezet(ImpSzerkezet.ImportTipus.NemzetkoziKuldemeny, this.importSzerkezetOszlopLista_WCIK, true);
                }
                else
                {
                    oKuldImpSzerkUl = new ImpSzerkezet(ImpSzerkezet.ImportTipus.NemzetkoziKuldemeny, this.importSzerkezetOszlopLista, false);
                }


                // Returns the zero-based index of the first row whose value parses as an integer
                // greater than maxValue, or -1 if none does. A column missing from the table falls
                // back to the column id mapped to the given column name. Values that do not parse,
                // such as empty cells, are ignored. Example: values 1, 5, 1000 with maxValue 999
                // give 2, and the message then shows row 3.
                Func<string, int, int> findFirstErrorRow = (string column, int maxValue) =>
                {
                    if (!this.mdtAdatokBg.Columns.Contains(column))
                    {
                        if (this.WCIKImport)
                            column = oKuldImpSzerkUl.GetOszlopAzonosito(column);
                        else
                            column = oKuldImpSzerkUl.GetOszlopAzonosito(column);
                    }

                    if (!String.IsNullOrEmpty(column) && this.mdtAdatokBg.Columns.Contains(column))
                    {
                        for (int rowId = 0; rowId < this.mdtAdatokBg.Rows.Count; rowId++)
                        {
                            int copies = 0;
                            if (int.TryParse(this.mdtAdatokBg.Rows[rowId][column].ToString(), out copies) &&
                                maxValue < copies)
                            {
                                return rowId;
                            }
                        }
                    }
                    return -1;
                };
                int rowIdx = -1;
                // masolatok_szama is checked first, and inverz_masolat only if no row there
                // exceeds 999. The message gives the row as 1-based, so index 4 is shown as row 5.
                if ((rowIdx = findFirstErrorRow("masolatok_szama", 999)) >= 0)
                    ex = new IOException(String.Format(Lokalizacio.Instance.GetUIString("HIBAS_IMPORT_MASOLAT_DB"), rowIdx + 1, 999));
                else if ((rowIdx = findFirstErrorRow("inverz_masolat", 999)) >= 0)
                    ex = new IOException(String.Format(Lokalizacio.Instance.GetUIString("HIBAS_IMPORT_INVERZMASOLAT_DB"), rowIdx + 1, 999));
                else
                    AddAiLog(String.Format(Lokalizacio.Instance.GetUIString("AUTO_IMPORT_BETOLTES"), (object)1));
            }
            // Detached so the helper holds no reference back to this view model.
            importHelper.ProgressRefresh -= new ImportHelper.ProgressFrissitEventHandler(importHelper_ProgressRefresh);
            return ex;
        }

        /// <summary>
        /// Used only while the import worker is running.
        /// </summary>
        private void importHelper_ProgressRefresh(object source, ProgressFrissitEventArgs e)
        {
            _importExportBackgroundWorker.ReportProgress(e.iPercent);
        }

        /// <summary>
        /// Runs on _workerfejlechez. XML passes without being read, and an unknown type fails. The
        /// import column list is filled here as a side effect. Progress is written straight to
        /// CurrentProgress, because this runs outside the import worker.
        /// </summary>
        private bool FejlecEllenorzese()
        {
            bool ok = false;
            if (this.WCIKImport)
            {
                this.ImportOszlopListaFeltolt_WCIK();
            }
            else
            {
                this.ImportOszlopListaFeltolt();
            }
            var importHelper = new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), true);
            importHelper.ProgressRefresh += new ImportHelper.ProgressFrissitEventHandler(importHelper_ProgressRefresh1);
            switch (allomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    ok = true;
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    ok = importHelper.HeaderCheckfromCSV(this.FileNev, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    ok = importHelper.HeaderCheckfromXLS(this.FileNev, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    ok = importHelper.HeaderCheckfromXLSX(this.FileNev, ImportHelper.ImportTetelekTipusa.NemzetkoziKuldemeny);
                    break;
            }
            importHelper.ProgressRefresh -= new ImportHelper.ProgressFrissitEventHandler(importHelper_ProgressRefresh1);
            return ok;
        }

        private void importHelper_ProgressRefresh1(object source, ProgressFrissitEventArgs e)
        {
            this.CurrentProgress = e.iPercent;
        }

        /// <summary>
        /// Uses the user-ordered export columns. The writers get the same order as the columns of
        /// KuldemenyAdatok.
        /// </summary>
        private Dictionary<string, string> ExcelOszlopok()
        {
            return this.oszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
        }
        private Dictionary<string, string> ExcelOszlopok_WCIK()
        {
            return this.oszlopLista_WCIK.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
        }

        /// <summary>
        /// Builds one main row per shipment, numbered from 1, followed by one row per customs entry
        /// and one per document, all with the same number. For example, a first shipment with two
        /// customs entries and one document gives four rows numbered 1, and the next shipment
        /// starts at 2.
        /// </summary>
        private DataTable KuldemenyAdatok()
        {
            DataTable mdtAdatok = new DataTable("export");
            foreach (OszlopHelper oszlop in this.oszlopLista)
            {
                mdtAdatok.Columns.Add(oszlop.OszlopAzon);
            }
            int sorindex = 0;
            if (this._kuldemenyek != null)
            {
                foreach (NemzetkoziKuldemeny kuldemeny in this._kuldemenyek)
                {
                    DataRow dr = mdtAdatok.NewRow();
                    sorindex++;
                    kuldemeny.FillExportDataRow(ref dr, sorindex);
                    mdtAdatok.Rows.Add(dr);
                    if (kuldemeny.NemzetkoziKuldemenyVamadatok != null)
                    {
                        foreach (NemzetkoziKuldemenyVamadat kuldvamadat in kuldemeny.NemzetkoziKuldemenyVamadatok)
                        {
                            dr = mdtAdatok.NewRow();
                            kuldemeny.FillVamadatokExportDataRow(ref dr, sorindex, kuldvamadat);
                            mdtAdatok.Rows.Add(dr);
                        }
                    }
                    if (kuldemeny.NemzetkoziKuldemenyDokumentumok != null)
                    {
                        foreach (NemzetkoziKuldemenyDokumentum kuldokumentum in kuldemeny.NemzetkoziKuldemenyDokumentumok)
                        {
                            dr = mdtAdatok.NewRow();
                            kuldemeny.FillDokumentumExportDataRow(ref dr, sorindex, kuldokumentum);
                            mdtAdatok.Rows.Add(dr);
                        }
                    }
                }
            }
            else
            {
                foreach (NemzetkoziKuldemenyTalalat kuldemeny in this._mKuldemenyTalalatok)
                {
                    DataRow dr = mdtAdatok.NewRow();
                    sorindex++;
                    kuldemeny.FillExportDataRow(ref dr, sorindex);
                    mdtAdatok.Rows.Add(dr);
                    if (kuldemeny.Kuldemeny.NemzetkoziKuldemenyVamadatok != null)
                    {
                        foreach (NemzetkoziKuldemenyVamadat kuldvamadat in kuldemeny.Kuldemeny.NemzetkoziKuldemenyVamadatok)
                        {
                            dr = mdtAdatok.NewRow();
                            kuldemeny.Kuldemeny.FillVamadatokExportDataRow(ref dr, sorindex, kuldvamadat);
                            mdtAdatok.Rows.Add(dr);
                        }
                    }
                    if (kuldemeny.Kuldemeny.NemzetkoziKuldemenyDokumentumok != null)
                    {
                        foreach (NemzetkoziKuldemenyDokumentum kuldokumentum in kuldemeny.Kuldemeny.NemzetkoziKuldemenyDokumentumok)
                        {
                            dr = mdtAdatok.NewRow();
                            kuldemeny.Kuldemeny.FillDokumentumExportDataRow(ref dr, sorindex, kuldokumentum);
                            mdtAdatok.Rows.Add(dr);
                        }
                    }
                }
            }

            return mdtAdatok;
        }

        /// <summary>
        /// Runs on the worker thread. It builds the table, writes it in the format given by
        /// allomanyTipus, then detaches progress and releases the helper. For an unknown type
        /// nothing is written, and null is returned.
        /// </summary>
        private Exception KuldemenyMentes()
        {
            Exception ex = null;
            var exportHelper = new KuldemenyExp(Lokalizacio.Instance.GetUIString("DOCWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"));
            exportHelper.ProgressFrissit += new KuldemenyExp.ProgressFrissitEventHandler(kuldemenyExp_ProgressFrissit);
            switch (this.allomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    ex = exportHelper.MentesXML(KuldemenyAdatok(), FileNev, this.ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    ex = exportHelper.MentesCSV(KuldemenyAdatok(), FileNev, this.ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    ex = exportHelper.MentesXLS(KuldemenyAdatok(), FileNev, this.ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    ex = exportHelper.MentesXLSX(KuldemenyAdatok(), FileNev, this.ExcelOszlopok());
                    break;
            }
            exportHelper.ProgressFrissit -= new KuldemenyExp.ProgressFrissitEventHandler(kuldemenyExp_ProgressFrissit);
            exportHelper.Felszabadit();
            return ex;
        }
        private void kuldemenyExp_ProgressFrissit(object sender, ProgressFrissitEventArgs e)
        {
            _importExportBackgroundWorker.ReportProgress(e.iPercent);
        }

        /// <summary>
        /// Shows the error window. Its close callback ProcessTheAnswer does nothing.
        /// </summary>
        private void HibaMegjelenit(Exception ex)
        {
            var vm = new HibaWindowViewModel(ex);
            DialogParameters dp = new DialogParameters();
            dp.Content = vm;
            App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Hibajelzes, ProcessTheAnswer);
        }

        private void ProcessTheAnswer(WindowClosedEventArgs result)
        {
        }

        /// <summary>
        /// Import needs an idle worker and a valid file name. It also needs a saved structure or a
        /// header that passed its check, and an available range.
        /// </summary>
        private bool ImportCanExecute()
        {
            return (!this._importExportBackgroundWorker.IsBusy && IsReady
                    && (this.IsSzerkezet || this.IsFejlec) && this._vanSzabadRagszamTartomany);
        }


        /// <summary>
        /// Opens a save dialog in export mode, or an open dialog in import or WCIK mode. Export is
        /// tested first, and automatic mode alone opens nothing. The open dialogs preselect the
        /// filter index stored locally under IMPORT_FILE_EXTENSION, which defaults to 1, the first
        /// filter.
        /// </summary>
        private void TallozoExecute()
        {
            if (this.Export)
            {
                System.Windows.Forms.SaveFileDialog dialog = new System.Windows.Forms.SaveFileDialog
                {
                    InitialDirectory = Path.GetDirectoryName((!String.IsNullOrEmpty(this.mFileNev)) ? this.mFileNev : this._exportFileNev),
                    AddExtension = true,
                    ValidateNames = true,
                    DefaultExt = "xls",
                    Filter = " Excel állományok (*.xls)|*.xls" +
                    "|Excel állományok (*.xlsx)|*.xlsx" +
                    "|CSV állományok (*.csv)|*.csv" +
                    "|XML állományok (*.xml)|*.xml",
                };
                App.Current.SharedDialogService.ShowSaveFileDialog(dialog, ProcessSave);
            }
            else if (this.Import)
            {
                int filterIndex = 1;
                using (var unit = new DataRepository.UnitOfWorkLocalDb())
                {
                    filterIndex = unit.Beallitasok.GetErtek<int>("IMPORT_FILE_EXTENSION", 1);
                }
                var dialog = new System.Windows.Forms.OpenFileDialog()
                {
                    InitialDirectory = Path.GetDirectoryName((!String.IsNullOrEmpty(this.mFileNev)) ? this.mFileNev : this._importFileNev),
                    CheckFileExists = true,
                    AddExtension = true,
                    CheckPathExists = true,
                    ValidateNames = true,
                    Multiselect = false,
                    DefaultExt = "xls",
                    Filter = " Excel állományok (*.xls)|*.xls" +
                    "|Excel állományok (*.xlsx)|*.xlsx" +
                    "|CSV állományok (*.csv)|*.csv" +
                    "|XML állományok (*.xml)|*.xml",
                    FilterIndex = filterIndex,
                };
                App.Current.SharedDialogService.ShowOpenDialog(dialog, ProcessOpen);
            }
            else if (this.WCIKImport)
            {
                int filterIndex = 1;
                using (var unit = new DataRepository.UnitOfWorkLocalDb())
                {
                    filterIndex = unit.Beallitasok.GetErtek<int>("IMPORT_FILE_EXTENSION", 1);
                }
                var dialog = new System.Windows.Forms.OpenFileDialog()
                {
                    InitialDirectory = Path.GetDirectoryName((!String.IsNullOrEmpty(this.mFileNev)) ? this.mFileNev : this._importFileNev),
                    CheckFileExists = true,
                    AddExtension = true,
                    CheckPathExists = true,
                    ValidateNames = true,
                    Multiselect = false,
                    DefaultExt = "xls",
                    Filter = " Excel állományok (*.xls)|*.xls" +
                    "|Excel állományok (*.xlsx)|*.xlsx" +
                    "|CSV állományok (*.csv)|*.csv" +
                    "|XML állományok (*.xml)|*.xml",
                    FilterIndex = filterIndex,
                };
                App.Current.SharedDialogService.ShowOpenDialog(dialog, ProcessOpen);
            }

        }

        /// <summary>
        /// Setting FileNev starts the header check. The chosen filter index is stored, so the next
        /// dialog opens with the same file type.
        /// </summary>
        public void ProcessOpen(OpenFileDialog dialog, DialogResult res)
        {
            if (res == DialogResult.OK)
            {
                FileNev = dialog.FileName;
                using (var unit = new DataRepository.UnitOfWorkLocalDb())
                {
                    unit.Beallitasok.InsertOrUpdate("IMPORT_FILE_EXTENSION", dialog.FilterIndex.ToString());
                    unit.Commit();
                }
            }

        }

        public void ProcessSave(SaveFileDialog dialog, DialogResult res)
        {
            if (res == DialogResult.OK)
            {
                FileNev = dialog.FileName;
            }
        }

        /// <summary>
        /// Matching ignores case, so "a.XlsX" gives XLSX. A name with no extension, or any other
        /// extension, gives UNKNOW. A null name leaves allomanyTipus unchanged.
        /// </summary>
        private void TipusBeallitas(string filename)
        {
            string extension = Path.GetExtension(filename);
            if (extension != null)
                switch (extension.ToUpper())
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
        /// In export mode this opens the column-order panel. In import mode it raises Szerkezet
        /// with the held structure object.
        /// </summary>
        private void SzerkezetExecute()
        {
            if (this.Export)
            {
                this.IsOszlopSorrend = true;
            }
            else
            {
                OnSzerkezet(_mKuldImpSzerkUl);
            }
        }
        /// <summary>
        /// Export needs an idle worker, a non-XML file and no automatic mode. Import also needs a
        /// header that failed its check, so the structure can be edited only when the header does
        /// not match.
        /// </summary>
        private bool SzerkezetCanExecute()
        {
            if (this.Export)
            {
                return (!this._importExportBackgroundWorker.IsBusy
                    && this.allomanyTipus != GlobalStatic.KivalaszthatoTipus.XML
                    && !String.IsNullOrEmpty(this.FileNev)
                    && !this.AutoImport);
            }
            return (!this.IsFejlec && !this._importExportBackgroundWorker.IsBusy && !this.Export
                    && this.allomanyTipus != GlobalStatic.KivalaszthatoTipus.XML
                    && !String.IsNullOrEmpty(this.FileNev)
                    && !this.AutoImport);
        }

        #endregion

        #region events
        public event KuldemenyImportSzerkezetEventHandler Szerkezet;

        /// <summary>
        /// Does nothing when there are no listeners.
        /// </summary>
        protected void OnSzerkezet(ImpSzerkezet kuldemenyImportSzerkezet)
        {
            if (Szerkezet != null)
            {
                KuldImpSzerkezetEventArgs e = new KuldImpSzerkezetEventArgs(kuldemenyImportSzerkezet);
                Szerkezet(this, e);
            }
        }

        public event EventHandler Visszalepes;

        /// <summary>
        /// Clears the file and the progress only when a listener exists.
        /// </summary>
        protected void OnVisszalepes()
        {
            if (Visszalepes != null)
            {
                FileNev = string.Empty;
                this.CurrentProgress = 0;
                Visszalepes(this, EventArgs.Empty);
            }
        }
        public event EventHandler NyomtatasKesz;

        protected void OnNyomtatasCompleted()
        {
            if (NyomtatasKesz != null)
            {
                NyomtatasKesz(this, EventArgs.Empty);
            }
        }
        public event EventHandler Megsem;

        protected void OnMegsem()
        {
            if (Megsem != null)
            {
                this.CurrentProgress = 0;
                Megsem(this, EventArgs.Empty);
            }
        }
        public event KuldemenyImportProcessEndEventHandler KuldemenyImportProcessEnd;

        /// <summary>
        /// Outside automatic mode the file name is cleared before the event is raised. In automatic
        /// mode it is kept, so AutomatikusImportVege can still find and move the file.
        /// </summary>
        protected void OnProcessEnd()
        {
            if (KuldemenyImportProcessEnd != null)
            {
                this.CurrentProgress = 0;
                if (!this.AutoImport)
                {
                    FileNev = string.Empty;
                }
                KuldemenyImportProcessEnd(this, new KuldImpProcessEndEventArgs(this.mdtKuldemenyAdatok));
            }
        }

        #endregion

    }

}
