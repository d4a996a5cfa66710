/*
 * Drives a screen that either exports every partner address to an XLS, XLSX, CSV or XML file or
 * picks a file to import partner data from. A file chosen in a dialog sets FileNev, which
 * validates the name, sets the file type from its extension and, in import mode, checks the file
 * for a header row. Export then shows a column-order step, and RendbenCommand starts the
 * BackgroundWorker, which saves that order and the file name and writes a DataTable built from the
 * address list. Import runs the same worker only to save the file name; on completion ProcessEnd
 * hands the path, type and header flag to its subscriber. Progress from the writer is passed
 * through the worker into CurrentProgress.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Forms;
using DialogResult = System.Windows.Forms.DialogResult;
using System.ComponentModel;

using Telerik.Windows.Controls;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using MvvmValidation;

using System.Linq.Expressions;
using Cimiratkitolto.DataRepository;


namespace Cimiratkitolto.Gui.ViewModel
{
    internal class ucPartnerTorzsExpImpViewModel : ViewModelBase
    {
        /// <summary>
        /// Export file name saved from an earlier run; used only as the dialog's starting directory
        /// when no file is chosen yet.
        /// </summary>
        private readonly string mExpFileNev;
        /// <summary>
        /// Import counterpart of mExpFileNev, used the same way by the open dialog.
        /// </summary>
        private readonly string mImpFileNev;
        private readonly BackgroundWorker worker;
        /// <summary>
        /// Saved column structure and file names for partner import, loaded in the constructor; its
        /// IsMentettSzerkezet drives IsSzerkezet.
        /// </summary>
        public ImpSzerkezet PartnerImportSzerkezet;
        private bool mAllomanySzerkezet;
        /// <summary>
        /// File type taken from the extension by TipusBeallitas; an unknown or empty extension
        /// leaves the previous value in place.
        /// </summary>
        private GlobalStatic.KivalaszthatoTipus mAllomanyTipus;

        private int mCurrentProgress;
        private bool mExport;
        private string mFileNev;
        private ObservableCollection<OszlopHelper> mImportOszlopLista;
        private ObservableCollection<OszlopHelper> mImportSzerkezetOszlopLista;
        private bool mIsEditalhatoFileNev;
        private bool mIsFejlec;
        private bool mIsLathatoExport;
        private bool mIsLathatoExportButton;
        private bool mIsLathatoImport;
        private bool mIsOszlopSorrend;
        private bool mIsSzerkezet;
        private OszlopHelper mKivalasztottOszlop;
        private ObservableCollection<OszlopHelper> mOszlopLista;
        private readonly RelayCommand importCommand;
        /// <summary>
        /// Names of properties whose validation currently fails; IsReady is true only while this
        /// list is empty.
        /// </summary>
        private readonly List<string> colRendben = new List<string>();

        public ucPartnerTorzsExpImpViewModel()
            : base(false)
        {
            FileNev = string.Empty;
            // The first FileNev assignment above runs before this rule is added; the rule applies
            // to the empty name set again when Export switches to true below.
            Validator.AddRule(() => FileNev,
                              () => RuleResult.Assert(!string.IsNullOrEmpty(FileNev), Lokalizacio.Instance.GetUIString("FIELDREQUIRED")));
            worker = new BackgroundWorker();
            IsLathatoExport = true;
            IsLathatoImport = true;
            IsEditalhatoFileNev = false;
            Export = true;
            IsReady = true;
            IsFejlec = true;
            // The command body only starts the worker; DoWork does the saving and the completion
            // handler decides what follows.
            importCommand = new RelayCommand(() => { worker.RunWorkerAsync(); }, () => ImportCanExecute());
            worker.DoWork += DoWork;
            worker.ProgressChanged += ProgressChanged;
            // Must be true before any ReportProgress call, otherwise BackgroundWorker throws
            // InvalidOperationException.
            worker.WorkerReportsProgress = true;
            worker.RunWorkerCompleted += worker_RunWorkerCompleted;

            // The structure list has to be filled first because the ImpSzerkezet constructor
            // receives it.
            ImportSzerkezetOszlopListaFeltolt();
            PartnerImportSzerkezet = new ImpSzerkezet(ImpSzerkezet.ImportTipus.Partner, mImportSzerkezetOszlopLista, false);
            IsSzerkezet = PartnerImportSzerkezet.IsMentettSzerkezet;

            mExpFileNev = PartnerImportSzerkezet.MentettEXPFileName;
            mImpFileNev = PartnerImportSzerkezet.MentettIMPFileName;
            // Runs after Export is set to true, so the default column list is the export one.
            OszlopListaFeltolt();
        }

        public int CurrentProgress
        {
            get { return mCurrentProgress; }
            private set
            {
                if (mCurrentProgress != value)
                {
                    mCurrentProgress = value;
                    OnPropertyChanged("CurrentProgress");
                }
            }
        }

        public bool IsReady
        {
            // Derived from colRendben rather than a stored flag.
            get { return colRendben.Count == 0; }
            // The assigned value is not stored; a set only raises the change notification so
            // bindings read the getter again.
            private set { OnPropertyChanged("IsReady"); }
        }

        public bool IsSzerkezet
        {
            get { return mIsSzerkezet; }
            private set
            {
                mIsSzerkezet = value;
                OnPropertyChanged("IsSzerkezet");
            }
        }

        public bool IsFejlec
        {
            get { return mIsFejlec; }
            private set
            {
                mIsFejlec = value;
                OnPropertyChanged("IsFejlec");
            }
        }

        public string SorrendTitle
        {
            get { return Lokalizacio.Instance.GetUIString("PARTNEREXPTITLE"); }
        }

        public bool IsOszlopSorrend
        {
            get { return mIsOszlopSorrend; }
            set
            {
                mIsOszlopSorrend = value;
                OnPropertyChanged("IsOszlopSorrend");
            }
        }

        public bool AllomanySzerkezet
        {
            get { return mAllomanySzerkezet; }
            set
            {
                mAllomanySzerkezet = value;
                OnPropertyChanged("AllomanySzerkezet");
            }
        }

        /// <summary>
        /// Switching modes clears the chosen file, which also puts the empty name back into the
        /// failing validations, so a file must be chosen again for the new mode.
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
                OnPropertyChanged("Export");
                IsLathatoExportButton = mExport;
            }
        }

        public bool IsLathatoExportButton
        {
            get { return mIsLathatoExportButton; }
            private set
            {
                mIsLathatoExportButton = value;
                OnPropertyChanged("IsLathatoExportButton");
            }
        }

        public bool IsLathatoExport
        {
            get { return mIsLathatoExport; }
            private set
            {
                mIsLathatoExport = value;
                OnPropertyChanged("IsLathatoExport");
            }
        }

        public bool IsLathatoImport
        {
            get { return mIsLathatoImport; }
            private set
            {
                mIsLathatoImport = value;
                OnPropertyChanged("IsLathatoImport");
            }
        }

        public string FileNev
        {
            get { return mFileNev; }
            set
            {
                // The name is removed first so it is never listed twice, then added back only if
                // the new value fails the rule.
                colRendben.Remove("FileNev");
                mFileNev = value;
                if (!Validator.Validate(() => FileNev).IsValid)
                    colRendben.Add("FileNev");
                // Runs for every value, so the file type always follows the latest extension
                // before the header check below uses it.
                TipusBeallitas(FileNev);
                OnPropertyChanged("IsReady");
                OnPropertyChanged("FileNev");
                // The header is checked only for a non-empty import file; in export mode IsFejlec
                // keeps its last value.
                if (!Export && !string.IsNullOrEmpty(mFileNev))
                {
                    IsFejlec = FejlecEllenorzese();
                }
            }
        }

        public bool IsEditalhatoFileNev
        {
            get { return mIsEditalhatoFileNev; }
            private set
            {
                mIsEditalhatoFileNev = value;
                OnPropertyChanged("IsEditalhatoFileNev");
            }
        }

        /// <summary>
        /// Returns the same instance so the column-order view can bind to this view model as its
        /// own context.
        /// </summary>
        public ucPartnerTorzsExpImpViewModel OszlopSorrendDataContext
        {
            get { return this; }
        }

        public OszlopHelper KivalasztottOszlop
        {
            get { return mKivalasztottOszlop; }
            set
            {
                mKivalasztottOszlop = value;
                OnPropertyChanged("KivalasztottOszlop");
            }
        }

        public ObservableCollection<OszlopHelper> OszlopLista
        {
            get { return mOszlopLista; }
            set
            {
                mOszlopLista = value;
                OnPropertyChanged("OszlopLista");
            }
        }

        /// <summary>
        /// Runs on the worker thread and returns a two-item list whose first item is the export
        /// exception or null; the second is always null.
        /// </summary>
        private void DoWork(object sender, DoWorkEventArgs e)
        {
            // Only raises the IsReady notification; readiness still comes from colRendben.
            IsReady = false;
            var result = new List<object>();
            if (mExport)
            {
                // The column order and file name are saved before the file is written, so they are
                // kept even if the write fails.
                ImpSzerkezet.ExpOszlopSorrendMent(ImpSzerkezet.ImportTipus.Partner, mOszlopLista);
                PartnerImportSzerkezet.PartnerExpFileNevMent(mFileNev);
                Exception exception = PartnerMentes();
                result.Add(exception);
                result.Add(null);
                e.Result = result;
            }
            else
            {
                // Import does no reading here; the chosen name is saved and the data is read by
                // the ProcessEnd subscriber.
                PartnerImportSzerkezet.PartnerImpFileNevMent(mFileNev);
                result.Add(null);
                result.Add(null);
                e.Result = result;
            }
        }

        /// <summary>
        /// Runs on the thread that started the worker and picks the dialog to show from the
        /// worker's result.
        /// </summary>
        private void worker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // When DoWork threw, e.Result must not be read, so the result stays null and e.Error
            // is used instead.
            var result = e.Error == null ? (List<object>)e.Result : null;

            // Makes WPF re-query every CanExecute now that the worker is no longer busy.
            CommandManager.InvalidateRequerySuggested();
            var exception = e.Error ?? (Exception)result.ElementAt(0);
            if (exception == null)
            {
                if (Export)
                {
                    DialogParameters parameters = new DialogParameters();
                    parameters.Content = Lokalizacio.Instance.GetUIString("EXPORTSUCCESS");
                    // The Back event is raised only after the user closes the success window,
                    // through ProcessTheAnswerSaved.
                    App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Information, ProcessTheAnswerSaved);
                }
                else
                    OnProcessEnd();
            }
            else
                HibaMegjelenit(exception);
        }

        public void ProcessTheAnswerSaved(WindowClosedEventArgs result)
        {
            OnVisszalepes();
        }

        private void ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            CurrentProgress = e.ProgressPercentage;
        }

        /// <summary>
        /// Lets the caller refresh IsSzerkezet after the saved structure was edited, for example
        /// after handling the Szerkezet event.
        /// </summary>
        public void PartnerImportSzerkezetFelolvasasa()
        {
            IsSzerkezet = PartnerImportSzerkezet.IsMentettSzerkezet;
        }

        /// <summary>
        /// Moves the selected column one step up when bFel is true, otherwise one step down, by
        /// removing it and inserting it at the neighbouring index; for example, index 2 moved up is
        /// removed and inserted at 1. The first item moved up or the last moved down stays where it
        /// is.
        /// </summary>
        private void Mozgat(bool bFel)
        {
            if (mKivalasztottOszlop != null && mOszlopLista.Contains(mKivalasztottOszlop))
            {
                var kivalasztott = mKivalasztottOszlop;
                int index = mOszlopLista.IndexOf(kivalasztott);

                if (bFel)
                {
                    if (index > 0)
                    {
                        mOszlopLista.Remove(kivalasztott);
                        mOszlopLista.Insert(index - 1, kivalasztott);
                    }
                }
                else
                {
                    if (index < mOszlopLista.Count - 1)
                    {
                        mOszlopLista.Remove(kivalasztott);
                        mOszlopLista.Insert(index + 1, kivalasztott);
                    }
                }

                // Assigning the selection again raises its change notification for the moved item.
                KivalasztottOszlop = kivalasztott;
            }
        }

        private void ImportSzerkezetOszlopListaFeltolt()
        {
            // Filled only once; later calls keep the existing list.
            if (mImportSzerkezetOszlopLista == null)
            {
                mImportSzerkezetOszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (var s in GlobalStatic.GetPartnerOszlopokSzerkezet())
                {
                    mImportSzerkezetOszlopLista.Add(s);
                }
            }
        }

        private void ImportOszlopListaFeltolt()
        {
            if (mImportOszlopLista == null)
            {
                mImportOszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (var s in GlobalStatic.GetPartnerImportOszlopok())
                {
                    mImportOszlopLista.Add(s);
                }
            }
        }

        private Dictionary<string, string> ImportExcelOszlopok()
        {
            // ToDictionary throws ArgumentException if two columns share an OszlopAzon.
            return mImportOszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
        }
 
        /// <summary>
        /// Uses the saved export column order when it has items; otherwise it falls back to the
        /// default partner columns for the current mode.
        /// </summary>
        private void OszlopListaFeltolt()
        {
            mOszlopLista = PartnerImportSzerkezet.OszlopSorrend;
            if (mOszlopLista.Count == 0)
            {
                mOszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (var s in GlobalStatic.GetPartnerOszlopok(Export))
                {
                    mOszlopLista.Add(s);
                }
            }
            OnPropertyChanged("OszlopLista");
            // First throws if neither source gives any column, so at least one is required.
            KivalasztottOszlop = mOszlopLista.First();
        }

        private void importHelper_ProgressRefresh(object source, ProgressFrissitEventArgs e)
        {
            worker.ReportProgress(e.iPercent);
        }

        /// <summary>
        /// Returns whether the chosen import file has a header row, using the reader that matches
        /// mAllomanyTipus; XML always counts as having one, and a type with no case returns false.
        /// </summary>
        private bool FejlecEllenorzese()
        {
            bool ret = false;
            ImportOszlopListaFeltolt();
            var helper = new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), false);
            helper.ProgressRefresh += importHelper_ProgressRefresh;
            switch (mAllomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    ret = true;
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    ret = helper.HeaderCheckfromCSV(FileNev, ImportHelper.ImportTetelekTipusa.Partner);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    ret = helper.HeaderCheckfromXLS(FileNev, ImportHelper.ImportTetelekTipusa.Partner);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    ret = helper.HeaderCheckfromXLSX(FileNev, ImportHelper.ImportTetelekTipusa.Partner);
                    break;
            }
            // The progress handler is detached again so the helper holds no reference to this view
            // model afterwards.
            helper.ProgressRefresh -= importHelper_ProgressRefresh;
            return ret;
        }

        private Dictionary<string, string> ExcelOszlopok()
        {
            // Maps each column id to its type for the writer; duplicate ids make ToDictionary
            // throw.
            return mOszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
        }

        /// <summary>
        /// Builds one row per address; columns follow the user's order, but each row sets a fixed
        /// set of column names, so a column list without any of them makes the DataRow indexer
        /// throw ArgumentException.
        /// </summary>
        private DataTable PartnerAdatok()
        {
            var dt = new DataTable("partner");
            DataRow dr;
            int i;

            // Oszlopok felvétele
            foreach (var oszlopok in mOszlopLista)
            {
                dt.Columns.Add(oszlopok.OszlopAzon);
            }

            // A táblázat feltöltése
            var partnerAdatok = new PartnerAdatokManager();
            // The argument false is passed straight to Cimadatok; which addresses it selects
            // depends on that method.
            var lista = partnerAdatok.Cimadatok(false);

            // Soronként beillesztjük a partner adatait
            i = 0;
            foreach (CimekEntity cim in lista)
            {
                Logic.PartnerEllenorzes.FormazottTelefonszam frmTelefonszam = Logic.PartnerEllenorzes.TelefonszamFormazas(cim.Partner.Telefonszam);
                dr = dt.NewRow();
                i++;
                // Running number starting at 1, so the third address gets "3".
                dr["sorszam"] = i.ToString();
                dr["nev"] = cim.Partner.Nev;
                dr["telepules"] = cim.Telepules;
                dr["kezbesitesi_mod"] = cim.KezbesitesiMod;
                dr["irsz"] = cim.Irsz;
                // A phone number that passes TelefonszamFormazas is written in its formatted form;
                // otherwise the stored value goes out unchanged.
                dr["telefonszam"] = frmTelefonszam.isValid ? frmTelefonszam.BRITEVIAFormatumErtek : frmTelefonszam.EredetiErtek;
                dr["email"] = cim.Partner.Email;
                dr["ugyfeladat_1"] = cim.Partner.Ugyfeladat1;
                dr["ugyfeladat_2"] = cim.Partner.Ugyfeladat2;
                dr["partnerkod"] = cim.Partner.PartnerKod;
                dr["kozterulet_nev"] = cim.KozteruletNev;
                dr["kozterulet_jelleg"] = cim.Jelleg;
                dr["kozterulet_hsz"] = cim.Hazszam;
                dr["kezbesito_hely"] = cim.Megnevezes;
                dr["megjegyzes"] = cim.Megjegyzes;
                dt.Rows.Add(dr);
            }
            return dt;
        }

        /// <summary>
        /// Writes the table in the format chosen by the extension and returns the writer's
        /// exception instead of throwing it. The table is built only inside the matching case; if
        /// the type matches no case, nothing is written and null is returned.
        /// </summary>
        private Exception PartnerMentes()
        {
            Exception ex = null;
            var partnerExp = new PartnerExport(Lokalizacio.Instance.GetUIString("DOCWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"));
            partnerExp.ProgressFrissit += partnerExp_ProgressFrissit;
            switch (mAllomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    ex = partnerExp.PartnerMentesXML(PartnerAdatok(), FileNev, ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    ex = partnerExp.PartnerMentesCSV(PartnerAdatok(), FileNev, ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    ex = partnerExp.PartnerMentesXLS(PartnerAdatok(), FileNev, ExcelOszlopok());
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    ex = partnerExp.PartnerMentesXLSX(PartnerAdatok(), FileNev, ExcelOszlopok());
                    break;
            }
            partnerExp.ProgressFrissit -= partnerExp_ProgressFrissit;
            // Called after detaching the handler, on every path including a failed write.
            partnerExp.Felszabadit();
            return ex;
        }

        private void partnerExp_ProgressFrissit(object sender, ProgressFrissitEventArgs e)
        {
            // ReportProgress raises ProgressChanged on the thread that started the worker, so
            // CurrentProgress is updated from there.
            worker.ReportProgress(e.iPercent);
        }

        /// <summary>
        /// Shows the exception in the shared error window; the screen stays on the current step.
        /// </summary>
        private void HibaMegjelenit(Exception ex)
        {
            var hibaViewModel = new HibaWindowViewModel(ex);
            DialogParameters parameters = new DialogParameters();
            parameters.Content = hibaViewModel;
            App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Hibajelzes, ProcessTheAnswer);
        }

        private void ProcessTheAnswer(WindowClosedEventArgs result)
        {
            // Whatever the answer, nothing further happens after the error window closes.
            var answer = result.DialogResult;
            if (answer == true)
                return;
        }

        #region Eseménykezelők

        /// <summary>
        /// Carries the structure object to the subscriber that lets the user define the import
        /// columns.
        /// </summary>
        public class PartnerImportSzerkezetEventArgs : EventArgs
        {
            public ImpSzerkezet PartnerImportSzerkezet;
            public PartnerImportSzerkezetEventArgs(ImpSzerkezet PartnerImportSzerkezet)
            {
                this.PartnerImportSzerkezet = PartnerImportSzerkezet;
            }
        }

        public delegate void PartnerImportSzerkezetEventHandler(object source, PartnerImportSzerkezetEventArgs e);

        public event PartnerImportSzerkezetEventHandler Szerkezet;

        protected void OnSzerkezet(ImpSzerkezet PartnerImportSzerkezet)
        {
            if (Szerkezet != null)
            {
                var args = new PartnerImportSzerkezetEventArgs(PartnerImportSzerkezet);
                Szerkezet(this, args);
            }
        }

        public event EventHandler Visszalepes;

        /// <summary>
        /// Nothing is cleared when no one listens; otherwise the file name and progress are reset
        /// before the event is raised.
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
        public delegate void ProcessEndEventHandler(object source, ProcessEndEventArgs e);

        public event ProcessEndEventHandler ProcessEnd;

        /// <summary>
        /// Raises the event with the current name, type and header flag before FileNev is cleared,
        /// because clearing it empties mFileNev.
        /// </summary>
        protected void OnProcessEnd()
        {
            if (ProcessEnd != null)
            {
                CurrentProgress = 0;
                ProcessEnd(this, new ProcessEndEventArgs(mFileNev, mAllomanyTipus, IsFejlec));

                FileNev = string.Empty;
            }
        }
        #endregion

        #region Commands
        public RelayCommand ImportCommand
        {
            get { return importCommand; }
        }

        private bool ImportCanExecute()
        {
            // Import needs a valid file name and either a saved column structure or a header row
            // in the file to map columns by.
            return !worker.IsBusy && IsReady && (IsSzerkezet || IsFejlec);
        }

        private RelayCommand tallozoCommand;

        public RelayCommand TallozoCommand
        {
            // Created on first access and reused afterwards, like the other lazily created
            // commands.
            get { return tallozoCommand ?? (tallozoCommand = new RelayCommand(TallozoExecute, TallozoCanExecute)); }
        }

        /// <summary>
        /// In export mode opens a save dialog; otherwise it opens a single-file open dialog whose
        /// filter starts at the index stored in the local settings. Both start in the directory of
        /// the current file, or of the saved name when none is chosen.
        /// </summary>
        private void TallozoExecute()
        {
            if (Export)
            {
                var dialog = new SaveFileDialog();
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
                dialog.Filter = " Excel állományok (*.xls)|*.xls|Excel állományok (*.xlsx)|*.xlsx|CSV állományok (*.csv)|*.csv|XML állományok (*.xml)|*.xml";
                App.Current.SharedDialogService.ShowSaveFileDialog(dialog, ProcessSave);
            }
            else
            {
                int index = 1;
                using (var unitOfWork = new UnitOfWorkLocalDb())
                {
                    // The setting holds the filter index picked in the last open dialog; 1 is used
                    // when it is absent, which is the first filter entry, *.xls.
                    index = unitOfWork.Beallitasok.GetErtek("IMPORT_FILE_EXTENSION", 1);
                }
                var dialog = new OpenFileDialog();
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
                dialog.Filter = " Excel állományok (*.xls)|*.xls|Excel állományok (*.xlsx)|*.xlsx|CSV állományok (*.csv)|*.csv|XML állományok (*.xml)|*.xml";
                dialog.FilterIndex = index;
                App.Current.SharedDialogService.ShowOpenDialog(dialog, ProcessOpen);
            }
        }

        /// <summary>
        /// A confirmed pick sets FileNev, which runs validation, type detection and the header
        /// check, and stores the filter index for the next open dialog.
        /// </summary>
        public void ProcessOpen(OpenFileDialog dialog, DialogResult res)
        {
            if (res == DialogResult.OK)
            {
                FileNev = dialog.FileName;
                using (var unitOfWork = new UnitOfWorkLocalDb())
                {
                    // The index is saved even if the same index was already stored; InsertOrUpdate
                    // and Commit write it to the local database.
                    unitOfWork.Beallitasok.InsertOrUpdate("IMPORT_FILE_EXTENSION", dialog.FilterIndex.ToString());
                    unitOfWork.Commit();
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
        /// Compares the extension in upper case, so "report.Xlsx" gives XLSX; any other extension
        /// keeps the previous type.
        /// </summary>
        private void TipusBeallitas(string filename)
        {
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
            }
        }

        private bool TallozoCanExecute()
        {
            // Browsing is allowed when the current name is valid or still empty, and never while
            // the worker runs.
            return (IsReady || string.IsNullOrEmpty(FileNev)) && !worker.IsBusy;
        }

        private RelayCommand exportCommand;

        public RelayCommand ExportCommand
        {
            get { return exportCommand ?? (exportCommand = new RelayCommand(ExportExecute, ExportCanExecute)); }
        }

        private RelayCommand rendbenCommand;

        public RelayCommand RendbenCommand
        {
            // Closes the column-order step and starts the export in the background; its CanExecute
            // is always true.
            get { return rendbenCommand ?? (rendbenCommand = new RelayCommand(() =>
           {
               IsOszlopSorrend = false;
               worker.RunWorkerAsync();
           }, () =>
           {
               return true;
           })); }
        }

        private void ExportExecute()
        {
            // Export does not start here; it only shows the column-order step, and RendbenCommand
            // starts the worker from there.
            IsOszlopSorrend = true;
        }

        private bool ExportCanExecute()
        {
            return !worker.IsBusy && IsReady;
        }

        private RelayCommand visszaCommand;

        public RelayCommand VisszaCommand
        {
            get { return visszaCommand ?? (visszaCommand = new RelayCommand(VisszaExecute, VisszaCanExecute)); }
        }

        private void VisszaExecute()
        {
            OnVisszalepes();
        }

        private bool VisszaCanExecute()
        {
            return !worker.IsBusy;
        }

        private RelayCommand felCommand;

        public RelayCommand FelCommand
        {
            get { return felCommand ?? (felCommand = new RelayCommand(FelExecute, FelCanExecute)); }
        }

        private RelayCommand leCommand;

        public RelayCommand LeCommand
        {
            get { return leCommand ?? (leCommand = new RelayCommand(LeExecute, LeCanExecute)); }
        }

        private void FelExecute()
        {
            Mozgat(true);
        }

        private bool FelCanExecute()
        {
            // Only a selection is required; Mozgat itself ignores a move past either end.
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
            get { return szerkezetCommand ?? (szerkezetCommand = new RelayCommand(SzerkezetExecute, SzerkezetCanExecute)); }
        }

        private void SzerkezetExecute()
        {
            OnSzerkezet(PartnerImportSzerkezet);
        }

        private bool SzerkezetCanExecute()
        {
            // Offered only in import mode for a chosen non-XML file without a header row, when the
            // columns must be described before import.
            return !IsFejlec && !worker.IsBusy && !Export && mAllomanyTipus != GlobalStatic.KivalaszthatoTipus.XML && !string.IsNullOrEmpty(FileNev);
        }


        #endregion

    }
}
