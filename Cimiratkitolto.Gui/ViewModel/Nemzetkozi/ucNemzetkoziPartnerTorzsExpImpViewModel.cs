/*
 * Drives a screen that either exports the international partner register to a file or picks a file
 * to import it from, with the Export flag choosing the mode. The browse command opens a save or
 * open dialog, and that sets FileNev. The FileNev setter validates the name, sets the file type
 * from the extension and, in import mode, checks the file for a header row. In export mode
 * ExportCommand shows the column-order panel, and RendbenCommand hides it and starts the
 * BackgroundWorker, which saves the column order and file name and writes the partner rows. In
 * import mode ImportCommand starts the worker, which only stores the file name; ProcessEnd then
 * hands the path, type and header flag to the listener. Readiness is derived from colRendben, and
 * the worker returns a two-slot list whose first slot holds an exception or null.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nemzetkozi;
using Telerik.Windows.Controls;
using MessageBox = Telerik.Windows.Controls.RadWindow;
using SaveFileDialog = System.Windows.Forms.SaveFileDialog;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
    /// <summary>
    /// Shows no navigation itself; it raises Szerkezet, Visszalepes and ProcessEnd for the hosting
    /// view to act on.
    /// </summary>
    class ucNemzetkoziPartnerTorzsExpImpViewModel : ViewModelBase
    {
        /// <summary>
        /// Saved export and import file names, read once in the constructor; the browse dialogs use
        /// them only for the initial directory when FileNev is empty.
        /// </summary>
        private readonly string mExpFileNev;
        private readonly string mImpFileNev;

        public delegate void PartnerImportSzerkezetEventHandler(object source, PartnerImportSzerkezetEventArgs e);
        public delegate void ProcessEndEventHandler(object source, ProcessEndEventArgs e);

        /// <summary>
        /// Raised by SzerkezetCommand so the host can let the user describe the layout of a file
        /// whose header check failed.
        /// </summary>
        public event PartnerImportSzerkezetEventHandler Szerkezet;
        /// <summary>
        /// Raised by the back command and after the export success dialog closes.
        /// </summary>
        public event EventHandler Visszalepes;
        /// <summary>
        /// Raised after the import worker completes without an exception.
        /// </summary>
        public event ProcessEndEventHandler ProcessEnd;

        /// <summary>
        /// Carries what a listener needs to read the chosen file: its path, the type taken from its
        /// extension and the header-check result.
        /// </summary>
        public class ProcessEndEventArgs : EventArgs
        {
            public string FilePath;
            public GlobalStatic.KivalaszthatoTipus FileTipus;
            public bool VanFejlec;

            public ProcessEndEventArgs(string FilePath, GlobalStatic.KivalaszthatoTipus FileTipus, bool VanFejlec)
            {
                this.FilePath = FilePath;
                this.FileTipus = FileTipus;
                this.VanFejlec = VanFejlec;
            }
        }

        public class PartnerImportSzerkezetEventArgs : EventArgs
        {
            public ImpSzerkezet PartnerImportSzerkezet;
            public PartnerImportSzerkezetEventArgs(ImpSzerkezet PartnerImportSzerkezet)
            {
                this.PartnerImportSzerkezet = PartnerImportSzerkezet;
            }
        }

        public ucNemzetkoziPartnerTorzsExpImpViewModel()
            : base(false)
        {
            // colRendben already exists from its field initializer, and an empty name has no
            // extension, so TipusBeallitas leaves the type unchanged here.
            FileNev = string.Empty;

            // The required-name rule; the FileNev setter turns a failure into an entry in
            // colRendben, which makes IsReady false.
            Validator.AddRule(() => FileNev, () => MvvmValidation.RuleResult.Assert(!string.IsNullOrEmpty(FileNev), Lokalizacio.Instance.GetUIString("FIELDREQUIRED")));

            worker = new BackgroundWorker();

            IsLathatoExport = true;
            IsLathatoImport = true;
            IsEditalhatoFileNev = false;
            // mExport is still false at this point, so this setter clears FileNev under the new
            // rule: colRendben gets "FileNev" and IsReady becomes false until a file is chosen.
            Export = true;
            // The IsReady setter ignores the value and only raises a change notification.
            IsReady = true;
            IsFejlec = true;

            // Starts the worker; DoWork reads mExport to decide between export and import.
            importCommand = new RelayCommand(() => { worker.RunWorkerAsync(); }, () => ImportCanExecute());
            worker.DoWork += DoWork;
            worker.ProgressChanged += ProgressChanged;
            // Must be true, otherwise BackgroundWorker.ReportProgress throws
            // InvalidOperationException.
            worker.WorkerReportsProgress = true;
            worker.RunWorkerCompleted += worker_RunWorkerCompleted;

            // Must run before the ImpSzerkezet below is built, because that constructor receives
            // this column list.
            ImportSzerkezetOszlopListaFeltolt();

            PartnerImportSzerkezet = new ImpSzerkezet(ImpSzerkezet.ImportTipus.NemzetkoziPartner, mImportSzerkezetOszlopLista, false);

            IsSzerkezet = PartnerImportSzerkezet.IsMentettSzerkezet;
            mExpFileNev = PartnerImportSzerkezet.MentettEXPFileName;
            mImpFileNev = PartnerImportSzerkezet.MentettIMPFileName;

            // Runs after Export is set to true, so when no saved order exists the default columns
            // are the export ones.
            OszlopListaFeltolt();
        }

        #region public property's

        /// <summary>
        /// Holds the saved column order and file names, and is passed to Szerkezet listeners.
        /// </summary>
        public ImpSzerkezet PartnerImportSzerkezet;

        private int mCurrentProgress;
        public int CurrentProgress
        {
            get { return mCurrentProgress; }
            private set
            {
                // Skips the notification when the value has not changed.
                if (mCurrentProgress == value) return;
                mCurrentProgress = value;
                OnPropertyChanged(() => CurrentProgress);
            }
        }

        public bool IsReady
        {
            get
            {
                // Derived only from colRendben; it is true when no property has failed validation.
                return colRendben.Count == 0;
            }
            private set
            {
                OnPropertyChanged(() => IsReady);
            }
        }

        private bool mIsSzerkezet;

        /// <summary>
        /// Tells whether a saved import structure exists; ImportCommand accepts a file without a
        /// header only when this is true.
        /// </summary>
        public bool IsSzerkezet
        {
            get { return mIsSzerkezet; }
            private set
            {
                mIsSzerkezet = value;
                OnPropertyChanged(() => IsSzerkezet);
            }
        }


        private bool mIsFejlec;
        /// <summary>
        /// In import mode, the header-check result of the chosen file; ProcessEnd passes it on as
        /// VanFejlec.
        /// </summary>
        public bool IsFejlec
        {
            get { return mIsFejlec; }
            private set
            {
                mIsFejlec = value;
                OnPropertyChanged(() => IsFejlec);
            }
        }

        public string SorrendTitle
        {
            get { return Lokalizacio.Instance.GetUIString("PARTNEREXPTITLE"); }
        }

        private bool mIsOszlopSorrend;

        /// <summary>
        /// True while the column-order panel is shown; ExportExecute sets it and RendbenCommand
        /// clears it.
        /// </summary>
        public bool IsOszlopSorrend
        {
            get { return mIsOszlopSorrend; }
            set
            {
                mIsOszlopSorrend = value;
                OnPropertyChanged(() => IsOszlopSorrend);
            }
        }

        private bool mAllomanySzerkezet;

        public bool AllomanySzerkezet
        {
            get { return mAllomanySzerkezet; }
            set
            {
                mAllomanySzerkezet = value;
                OnPropertyChanged(() => AllomanySzerkezet);
            }
        }

        /// <summary>
        /// Set only by TipusBeallitas from the file extension, and it selects the writer or header
        /// check; an unknown extension keeps the previous value.
        /// </summary>
        private GlobalStatic.KivalaszthatoTipus mAllomanyTipus;
        private bool mExport;
        /// <summary>
        /// Changing the mode clears FileNev, so IsReady becomes false, while setting the same mode
        /// again keeps the name. The export button follows the mode.
        /// </summary>
        public bool Export
        {
            get { return mExport; }
            set
            {
                if (mExport != value)
                {
                    FileNev = "";
                }
                mExport = value;
                OnPropertyChanged(() => Export);
                IsLathatoExportButton = mExport;
            }
        }

        private bool mIsLathatoExportButton;
        public bool IsLathatoExportButton
        {
            get
            {
                return mIsLathatoExportButton;
            }
            private set
            {
                mIsLathatoExportButton = value;
                OnPropertyChanged(() => IsLathatoExportButton);
            }
        }

        private bool mIsLathatoExport;
        public bool IsLathatoExport
        {
            get { return mIsLathatoExport; }
            private set
            {
                mIsLathatoExport = value;
                OnPropertyChanged(() => IsLathatoExport);
            }
        }

        private bool mIsLathatoImport;
        public bool IsLathatoImport
        {
            get { return mIsLathatoImport; }
            private set
            {
                mIsLathatoImport = value;
                OnPropertyChanged(() => IsLathatoImport);
            }
        }

        private string mFileNev;
        public string FileNev
        {
            get { return mFileNev; }
            set
            {
                // The old entry is removed first so colRendben holds at most one entry per
                // property. For example, "" adds "FileNev" and IsReady becomes false, and
                // "C:\x\p.csv" removes it, so IsReady is true and the type is CSV.
                colRendben.Remove(TypeHelpers.PropertyName<ucNemzetkoziPartnerTorzsExpImpViewModel>(p => p.FileNev));
                mFileNev = value;
                if (!Validator.Validate(() => FileNev).IsValid)
                {
                    colRendben.Add(TypeHelpers.PropertyName<ucNemzetkoziPartnerTorzsExpImpViewModel>(p => p.FileNev));
                }
                TipusBeallitas(FileNev);

                OnPropertyChanged(() => IsReady);
                OnPropertyChanged(() => FileNev);

                // The header check runs only in import mode, because an export target may not
                // exist yet; it runs synchronously on the calling thread.
                if (!Export && !string.IsNullOrEmpty(mFileNev))
                {
                    IsFejlec = FejlecEllenorzese();
                }
            }
        }

        private bool mIsEditalhatoFileNev;

        public bool IsEditalhatoFileNev
        {
            get { return mIsEditalhatoFileNev; }
            private set
            {
                mIsEditalhatoFileNev = value;
                OnPropertyChanged(() => IsEditalhatoFileNev);
            }
        }

        /// <summary>
        /// Returns this instance so the column-order panel binds to the same view model.
        /// </summary>
        public ucNemzetkoziPartnerTorzsExpImpViewModel OszlopSorrendDataContext { get { return this; } }

        private OszlopHelper mKivalasztottOszlop;

        /// <summary>
        /// The column moved by FelCommand and LeCommand; while it is null both commands are
        /// disabled.
        /// </summary>
        public OszlopHelper KivalasztottOszlop
        {
            get { return mKivalasztottOszlop; }
            set
            {
                mKivalasztottOszlop = value;
                OnPropertyChanged(() => KivalasztottOszlop);
            }
        }

        private ObservableCollection<OszlopHelper> mOszlopLista;

        /// <summary>
        /// This order defines the column order of the exported DataTable and the entries of the
        /// column map passed to the writer.
        /// </summary>
        public ObservableCollection<OszlopHelper> OszlopLista
        {
            get { return mOszlopLista; }
            set
            {
                mOszlopLista = value;
                OnPropertyChanged(() => OszlopLista);
            }
        }

        #endregion


        #region backgroundworker

        /// <summary>
        /// Runs on the worker thread. The export branch saves the column order and the file name
        /// before writing, so both are stored even when writing fails. The import branch only
        /// stores the file name, and reading the file is left to the ProcessEnd listener. The
        /// second result slot is always null.
        /// </summary>
        private void DoWork(object sender, DoWorkEventArgs e)
        {
            // Only raises a change notification; readiness still comes from colRendben.
            IsReady = false;

            List<object> result = new List<object>();

            if (mExport)
            {
                ImpSzerkezet.ExpOszlopSorrendMent(ImpSzerkezet.ImportTipus.NemzetkoziPartner, mOszlopLista);
                PartnerImportSzerkezet.NemzetkoziPartnerExpFileNevMent(mFileNev);
                // PartnerMentes returns the write error instead of throwing it, so the error
                // reaches the completion handler through the result list.
                Exception ex = PartnerMentes();
                result.Add(ex);
                result.Add(null);
                e.Result = result;
                return;
            }

            PartnerImportSzerkezet.NemzetkoziPartnerImpFileNevMent(mFileNev);

            result.Add(null);
            result.Add(null);
            e.Result = result;
        }

        private readonly BackgroundWorker worker;

        void worker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Result is read only when Error is null, because reading
            // RunWorkerCompletedEventArgs.Result after a failure rethrows the error.
            List<object> res = e.Error == null ? (List<object>)e.Result : null;
            // WPF does not notice worker.IsBusy changing, so this forces the commands to evaluate
            // CanExecute again.
            System.Windows.Input.CommandManager.InvalidateRequerySuggested();
            // The exception is either one thrown in DoWork or the one PartnerMentes returned in
            // slot 0.
            Exception ex = e.Error ?? (Exception)res.ElementAt(0);
            if (ex == null)
            {
                if (Export)
                {
                    Telerik.Windows.Controls.DialogParameters dp_Mentes = new Telerik.Windows.Controls.DialogParameters();
                    dp_Mentes.Content = Lokalizacio.Instance.GetUIString("EXPORTSUCCESS");
                    App.Current.SharedDialogService.ShowWindow(dp_Mentes, DialogWindowType.Information, ProcessTheAnswerSaved);
                }
                else
                {
                    OnProcessEnd();
                }
            }
            else
            {
                HibaMegjelenit(ex);
            }
        }

        /// <summary>
        /// Called when the export success dialog closes, and goes back to the previous view.
        /// </summary>
        public void ProcessTheAnswerSaved(WindowClosedEventArgs result)
        {
            OnVisszalepes();
        }

        private void ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            CurrentProgress = e.ProgressPercentage;
        }

        /// <summary>
        /// Re-reads IsMentettSzerkezet so that ImportCommand reflects a structure saved in the
        /// meantime.
        /// </summary>
        public void PartnerImportSzerkezetFelolvasasa()
        {
            IsSzerkezet = PartnerImportSzerkezet.IsMentettSzerkezet;
        }

        #endregion

        #region OszlopSorrend

        /// <summary>
        /// Moves the selected column one step. For example, with [A,B,C] and B selected, moving up
        /// finds index 1, removes B and inserts it at 0, giving [B,A,C]. At the top or bottom edge
        /// nothing moves. The selection is set again afterwards so the moved item stays selected
        /// and a notification is raised.
        /// </summary>
        private void Mozgat(bool bFel)
        {
            if ((mKivalasztottOszlop != null) && mOszlopLista.Contains(mKivalasztottOszlop))
            {
                OszlopHelper item = mKivalasztottOszlop;
                int currentIndex = mOszlopLista.IndexOf(item);
                if (bFel)
                {
                    if (currentIndex > 0)
                    {
                        mOszlopLista.Remove(item);
                        mOszlopLista.Insert(currentIndex - 1, item);
                    }
                }
                else
                {
                    if (currentIndex < (mOszlopLista.Count - 1))
                    {
                        mOszlopLista.Remove(item);
                        mOszlopLista.Insert(currentIndex + 1, item);
                    }
                }
                KivalasztottOszlop = item;
            }
        }

        /// <summary>
        /// Filled only once; the null check keeps repeated calls from adding the columns twice.
        /// </summary>
        private void ImportSzerkezetOszlopListaFeltolt()
        {
            if (mImportSzerkezetOszlopLista == null)
            {
                mImportSzerkezetOszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (var oszlop in GlobalStatic.GetNemzetkoziPartnerOszlopokSzerkezet())
                {
                    mImportSzerkezetOszlopLista.Add(oszlop);
                }
            }
        }

        /// <summary>
        /// Filled lazily on the first header check, and later calls keep the existing list.
        /// </summary>
        private void ImportOszlopListaFeltolt()
        {
            if (mImportOszlopLista == null)
            {
                mImportOszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (var oszlop in GlobalStatic.GetNemzetkoziPartnerImportOszlopok())
                {
                    mImportOszlopLista.Add(oszlop);
                }
            }
        }

        /// <summary>
        /// Maps each column id to its type; ToDictionary throws ArgumentException on a duplicate
        /// OszlopAzon.
        /// </summary>
        private Dictionary<string, string> ImportExcelOszlopok()
        {
            return mImportOszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
        }

        private ObservableCollection<OszlopHelper> mImportOszlopLista;
        private ObservableCollection<OszlopHelper> mImportSzerkezetOszlopLista;

        /// <summary>
        /// Uses the saved order from the import structure, and falls back to the defaults for the
        /// current mode when it is empty. First() throws InvalidOperationException if the resulting
        /// list is empty.
        /// </summary>
        private void OszlopListaFeltolt()
        {
            mOszlopLista = PartnerImportSzerkezet.OszlopSorrend;
            if (mOszlopLista.Count == 0)
            {
                mOszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (var oszlop in GlobalStatic.GetNemzetkoziPartnerOszlopok(Export))
                {
                    mOszlopLista.Add(oszlop);
                }
            }

            OnPropertyChanged(() => OszlopLista);
            KivalasztottOszlop = mOszlopLista.First();
        }

        /// <summary>
        /// Names of the properties that fail validation; only FileNev is tracked, and IsReady is
        /// true when the list is empty.
        /// </summary>
        private readonly List<string> colRendben = new List<string>();

        #endregion

        #region Import

        #region private methods

        /// <summary>
        /// Forwards the import helper's progress percentage to the worker, which raises
        /// ProgressChanged.
        /// </summary>
        private void importHelper_ProgressRefresh(object source, ProgressFrissitEventArgs e)
        {
            worker.ReportProgress(e.iPercent);
        }

        /// <summary>
        /// XML counts as having a header without the file being read. CSV, XLS and XLSX are checked
        /// by the import helper, and any other type gives false. The progress handler is detached
        /// again before returning.
        /// </summary>
        private bool FejlecEllenorzese()
        {
            bool bEredmeny = false;
            
            ImportOszlopListaFeltolt();

            ImportHelper importHelper = new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), false);
            importHelper.ProgressRefresh += importHelper_ProgressRefresh;

            switch (mAllomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    bEredmeny = true;
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    bEredmeny = importHelper.HeaderCheckfromCSV(FileNev, ImportHelper.ImportTetelekTipusa.NemzetkoziPartner);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    bEredmeny = importHelper.HeaderCheckfromXLS(FileNev, ImportHelper.ImportTetelekTipusa.NemzetkoziPartner);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    bEredmeny = importHelper.HeaderCheckfromXLSX(FileNev, ImportHelper.ImportTetelekTipusa.NemzetkoziPartner);
                    break;
                default:
                    break;
            }

            importHelper.ProgressRefresh -= importHelper_ProgressRefresh;
            return bEredmeny;
        }
        #endregion

        #region Command

        public RelayCommand ImportCommand { get { return importCommand; } }

        private readonly RelayCommand importCommand;

        private bool ImportCanExecute()
        {
            // For example, a CSV without a header and with no saved structure keeps this false
            // until a structure is defined through SzerkezetCommand.
            return !worker.IsBusy && IsReady && (IsSzerkezet || IsFejlec);
        }

        private RelayCommand tallozoCommand;

        public RelayCommand TallozoCommand
        {
            // Created on first access and reused afterwards.
            get { return tallozoCommand ?? (tallozoCommand = new RelayCommand(TallozoExecute, TallozoCanExecute)); }
        }

        /// <summary>
        /// Export opens a save dialog; import opens an open dialog whose filter is preselected from
        /// the local setting. Both start in the folder of the current name, or else in the folder
        /// of the saved name.
        /// </summary>
        private void TallozoExecute()
        {
            if (Export)
            {
                SaveFileDialog dialog = new SaveFileDialog();
                if (!string.IsNullOrEmpty(mFileNev))
                {
                    dialog.InitialDirectory = Path.GetDirectoryName(mFileNev);
                }
                else
                {
                    dialog.InitialDirectory = Path.GetDirectoryName(mExpFileNev);
                }

                dialog.AddExtension = true;
                dialog.ValidateNames = true;
                dialog.DefaultExt = "xls";
                dialog.Filter =
                    " Excel állományok (*.xls)|*.xls" +
                    "|Excel állományok (*.xlsx)|*.xlsx" +
                    "|CSV állományok (*.csv)|*.csv" +
                    "|XML állományok (*.xml)|*.xml";

                App.Current.SharedDialogService.ShowSaveFileDialog(dialog, ProcessSave);
            }
            else
            {
                // FilterIndex is 1-based, so the default of 1 selects the first filter, the .xls
                // one.
                int iFilterIndex = 1;

                using (UnitOfWorkLocalDb uow = new UnitOfWorkLocalDb())
                {
                    iFilterIndex = uow.Beallitasok.GetErtek<int>("IMPORT_FILE_EXTENSION", 1);
                }

                OpenFileDialog dialog = new OpenFileDialog();
                if (!string.IsNullOrEmpty(mFileNev))
                {
                    dialog.InitialDirectory = Path.GetDirectoryName(mFileNev);
                }
                else
                {
                    dialog.InitialDirectory = Path.GetDirectoryName(mImpFileNev);
                }
                dialog.CheckFileExists = true;
                dialog.AddExtension = true;
                dialog.CheckPathExists = true;
                dialog.ValidateNames = true;
                dialog.Multiselect = false;
                dialog.DefaultExt = "xls";
                dialog.Filter =
                " Excel állományok (*.xls)|*.xls" +
                "|Excel állományok (*.xlsx)|*.xlsx" +
                "|CSV állományok (*.csv)|*.csv" +
                "|XML állományok (*.xml)|*.xml";
                dialog.FilterIndex = iFilterIndex;

                App.Current.SharedDialogService.ShowOpenDialog(dialog, ProcessOpen);
            }
        }

        /// <summary>
        /// Setting FileNev first runs validation, type detection and the header check. The chosen
        /// filter index is then stored so the next open dialog preselects it.
        /// </summary>
        public void ProcessOpen(OpenFileDialog dialog, DialogResult res)
        {
            if (res == DialogResult.OK)
            {
                FileNev = dialog.FileName;
                using (UnitOfWorkLocalDb uow = new UnitOfWorkLocalDb())
                {
                    uow.Beallitasok.InsertOrUpdate("IMPORT_FILE_EXTENSION", dialog.FilterIndex.ToString());
                    uow.Commit();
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

        private void TipusBeallitas(string filename)
        {
            // The comparison is case-insensitive through ToUpper: "list.Xlsx" gives ".XLSX", which
            // maps to XLSX. Any other extension leaves mAllomanyTipus as it was.
            switch (Path.GetExtension(filename).ToUpper())
            {
                case ".XLS":
                    mAllomanyTipus = GlobalStatic.KivalaszthatoTipus.XLS;
                    break;
                case ".XLSX":
                    mAllomanyTipus = GlobalStatic.KivalaszthatoTipus.XLSX;
                    break;
                case ".XML":
                    mAllomanyTipus = GlobalStatic.KivalaszthatoTipus.XML;
                    break;
                case ".CSV":
                    mAllomanyTipus = GlobalStatic.KivalaszthatoTipus.CSV;
                    break;
                default:
                    break;
            }
        }

        private bool TallozoCanExecute()
        {
            // Browsing is allowed while idle when the current name is valid or still empty.
            return (IsReady || string.IsNullOrEmpty(FileNev)) && !worker.IsBusy;
        }

        private RelayCommand exportCommand;

        public RelayCommand ExportCommand
        {
            get
            {
                return exportCommand ?? (exportCommand = new RelayCommand(ExportExecute, ExportCanExecute));
            }
        }

        private RelayCommand rendbenCommand;

        public RelayCommand RendbenCommand
        {
            get
            {
                // Hides the column-order panel and then starts the export worker. CanExecute is
                // always true, and RunWorkerAsync throws InvalidOperationException if the worker
                // is already busy.
                return rendbenCommand ??
                        (rendbenCommand = new RelayCommand(() =>
                        {
                            IsOszlopSorrend = false;
                            worker.RunWorkerAsync();
                        },
                        () =>
                        {
                            return true;
                        }));
            }
        }

        /// <summary>
        /// Only shows the column-order panel; the export itself starts from RendbenCommand.
        /// </summary>
        private void ExportExecute()
        {
            IsOszlopSorrend = true;
        }

        private bool ExportCanExecute()
        {
            return !worker.IsBusy && IsReady;
        }

        private RelayCommand visszaCommand;

        public RelayCommand VisszaCommand
        {
            get
            {
                return visszaCommand ?? (visszaCommand = new RelayCommand(VisszaExecute, VisszaCanExecute));
            }
        }

        private void VisszaExecute()
        {
            OnVisszalepes();
        }

        private bool VisszaCanExecute()
        {
            // Going back is blocked while the worker runs.
            return !worker.IsBusy;
        }

        private RelayCommand felCommand;

        public RelayCommand FelCommand
        {
            get
            {
                return felCommand ?? (felCommand = new RelayCommand(FelExecute, FelCanExecute));
            }
        }

        private RelayCommand leCommand;

        public RelayCommand LeCommand
        {
            get
            {
                return leCommand ?? (leCommand = new RelayCommand(LeExecute, LeCanExecute));
            }
        }

        private void FelExecute()
        {
            Mozgat(true);
        }

        private bool FelCanExecute()
        {
            // Checks only for a selection; at the list edges Mozgat leaves the order unchanged.
            return (mKivalasztottOszlop != null);
        }

        private void LeExecute()
        {
            Mozgat(false);
        }

        private bool LeCanExecute()
        {
            return (mKivalasztottOszlop != null);
        }

        private RelayCommand szerkezetCommand;

        public RelayCommand SzerkezetCommand
        {
            get
            {
                return szerkezetCommand ?? (szerkezetCommand = new RelayCommand(SzerkezetExecute, SzerkezetCanExecute));
            }
        }

        private void SzerkezetExecute()
        {
            OnSzerkezet(PartnerImportSzerkezet);
        }

        private bool SzerkezetCanExecute()
        {
            // Offered only in import mode, for a chosen non-XML file whose header check failed.
            return !IsFejlec && !worker.IsBusy && !Export && mAllomanyTipus != GlobalStatic.KivalaszthatoTipus.XML && !String.IsNullOrEmpty(FileNev);
        }

        #endregion

        #region Event

        protected void OnSzerkezet(ImpSzerkezet PartnerImportSzerkezet)
        {
            if (Szerkezet != null)
            {
                PartnerImportSzerkezetEventArgs e = new PartnerImportSzerkezetEventArgs(PartnerImportSzerkezet);
                Szerkezet(this, e);
            }
        }

        /// <summary>
        /// The reset of FileNev and the progress happens only when a listener is attached.
        /// </summary>
        protected void OnVisszalepes()
        {
            if (Visszalepes != null)
            {
                FileNev = string.Empty;
                CurrentProgress = 0;

                Visszalepes(this, EventArgs.Empty);
            }
        }

        protected void OnProcessEnd()
        {
            if (ProcessEnd != null)
            {
                // The event arguments are built before FileNev is cleared, because clearing it
                // empties mFileNev.
                CurrentProgress = 0;
                    ProcessEnd(this, new ProcessEndEventArgs(mFileNev, mAllomanyTipus, IsFejlec));
                FileNev = string.Empty;
            }
        }

        #endregion

        #endregion

        #region Export

        private Dictionary<string, string> ExcelOszlopok()
        {
            // Maps column ids to types for the writer; a duplicate OszlopAzon makes ToDictionary
            // throw ArgumentException.
            return mOszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
        }

        /// <summary>
        /// The table's columns come from mOszlopLista, but each row fills a fixed set of column
        /// names. If one of those names is missing from the list, the DataRow indexer throws
        /// ArgumentException. sorszam is a running number starting at 1.
        /// </summary>
        private DataTable PartnerAdatok()
        {
            DataTable dt = new DataTable("partner");

            foreach (var oszlop in mOszlopLista)
            {
                dt.Columns.Add(oszlop.OszlopAzon);
            }

            NemzetkoziPartnerAdatokManager cimlista = new NemzetkoziPartnerAdatokManager();
            int iIndex = 0;

            foreach (var torzs in cimlista.Cimadatok())
            {
                DataRow dr = dt.NewRow();
                iIndex++;
                dr["sorszam"] = iIndex.ToString();
                dr["nev"] = torzs.Partner.Nev;
                dr["szervezetnev"] = torzs.Partner.SzervezetNev;
                dr["orszagkod"] = torzs.OrszagKod;
                dr["telepules"] = torzs.Telepules;
                dr["cim"] = torzs.Cim;
                dr["irsz"] = torzs.Irsz;
                dr["telefonszam"] = torzs.Partner.Telefonszam;
                dr["fax"] = torzs.Partner.Fax;
                dr["email"] = torzs.Partner.Email;
                dr["ugyfeladat_1"] = torzs.Partner.Ugyfeladat1;
                dr["ugyfeladat_2"] = torzs.Partner.Ugyfeladat2;
                dr["partnerkod"] = torzs.Partner.PartnerKod;
                dr["megjegyzes"] = torzs.Megjegyzes;
                dt.Rows.Add(dr);
            }

            return dt;
        }

        /// <summary>
        /// The table is built only in the branch for the chosen type. For a type outside the four
        /// cases nothing is written and null is returned. The progress handler is detached and
        /// Felszabadit is called after the write.
        /// </summary>
        private Exception PartnerMentes()
        {
            Exception ret = null;

            PartnerExport partnerExp = new PartnerExport(Lokalizacio.Instance.GetUIString("DOCWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"));
            partnerExp.ProgressFrissit += partnerExp_ProgressFrissit;

            switch (mAllomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    ret = partnerExp.PartnerMentesXML(PartnerAdatok(), FileNev, ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    ret = partnerExp.PartnerMentesCSV(PartnerAdatok(), FileNev, ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    ret = partnerExp.PartnerMentesXLS(PartnerAdatok(), FileNev, ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    ret = partnerExp.PartnerMentesXLSX(PartnerAdatok(), FileNev, ExcelOszlopok());
                    break;
                default:
                    break;
            }
            partnerExp.ProgressFrissit -= partnerExp_ProgressFrissit;
            partnerExp.Felszabadit();

            return ret;
        }

        /// <summary>
        /// Forwards the writer's progress percentage to the worker.
        /// </summary>
        private void partnerExp_ProgressFrissit(object sender, ProgressFrissitEventArgs e)
        {
            worker.ReportProgress(e.iPercent);
        }

        #endregion

        #region HibaMegjelenítés

        /// <summary>
        /// Shows the exception in an error window through the shared dialog service.
        /// </summary>
        private void HibaMegjelenit(Exception ex)
        {
            HibaWindowViewModel model = new HibaWindowViewModel(ex);
            Telerik.Windows.Controls.DialogParameters dp_Mentes = new Telerik.Windows.Controls.DialogParameters();
            dp_Mentes.Content = model;
            App.Current.SharedDialogService.ShowWindow(dp_Mentes, DialogWindowType.Hibajelzes, ProcessTheAnswer);
        }

        /// <summary>
        /// Closing the error window needs no follow-up.
        /// </summary>
        private void ProcessTheAnswer(WindowClosedEventArgs result)
        {
        }

        #endregion
    }
}
