/*
 * Runs the import of a table of shipment rows in two background steps and lets the user correct
 * rows in between. The constructor wraps the DataTable, the column list, the feladojegyzek and the
 * settings in a KuldemenyImport processor. ImportFeldolgozas runs the checking pass on one
 * BackgroundWorker. When that pass ends, the view model either imports at once (no row has
 * ImportStatusz "FALSE") or switches to browsing, where the next/previous commands, the modify
 * command and the delete command work on the FALSE rows. The Import command runs Lezar on a second
 * worker, and the outcome is reported through the ImportVege, HibasImport or Visszalepes events.
 * Both completion handlers read IsAutoImportMegsem, and the error navigation shares three 1-based
 * positions, so callers must construct the view model, subscribe to its events, then call
 * ImportFeldolgozas.
 */
using Cimiratkitolto.DataRepository;
using KuldemenyWizard = Cimiratkitolto.Gui.Wizard.KuldemenyWizard;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Threading;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// The view model starts in ImportalandoKuldemenyekEllenorzese and is moved to Bongeszes only
    /// after a checking pass ends without an exception; VisszaCommand is enabled only in Bongeszes.
    /// </summary>
    class ucKuldemenyImportViewModel : ViewModelBase
    {
        #region Fields
        /// <summary>
        /// Signature of ImportVege; the args carry success, the rows, and the fixed and deleted
        /// counts.
        /// </summary>
        public delegate void ImportVegeHandler(object sender, ImportVegeEventArgs args);

        /// <summary>
        /// Only ImportalandoKuldemenyekEllenorzese and Bongeszes are ever assigned in this class.
        /// </summary>
        public enum Allapot { Bongeszes, KuldemenyModositas, KuldemenyTorles, Export, ImportalandoKuldemenyekEllenorzese};

        /// <summary>
        /// When true, failure and success paths raise ImportVege and skip Visszalepes; the one
        /// exception is non-automatic success, which raises both events.
        /// </summary>
        private readonly bool IsAutoImport;

        /// <summary>
        /// Runs DoZaroWork; its result is a two-item list of [bool ran, Exception or null] read by
        /// worker_RunZaroWorkerCompleted.
        /// </summary>
        private readonly BackgroundWorker Zaroworker;
        private readonly KuldemenyImport importaltKuldemenyFeldolgozo;
        /// <summary>
        /// Runs the checking pass (Feldolgozas); its result is a one-item list holding the
        /// Exception or null.
        /// </summary>
        private readonly BackgroundWorker importaltKuldemenyekFeldolgozoFolyamat;

        /// <summary>
        /// Set only by StopAutoImport; once true, the checking pass's result is ignored and the
        /// closing worker is not started.
        /// </summary>
        private bool IsAutoImportMegsem;
        /// <summary>
        /// Counts deletions in this session and is passed to ImportVege as pTorles.
        /// </summary>
        private int ToroltDb;

        private Kuldemeny _kivalasztott;

        private Alapbeallitasok alapbeallitasok;

        /// <summary>
        /// Bound by the view; its Source is assigned only after a successful checking pass.
        /// </summary>
        private readonly CollectionViewSource mcolImportKuldemenyek = new CollectionViewSource();
        /// <summary>
        /// Cached list filled on the first read of ImportKuldemenyek. OrderKuldemenyList,
        /// ElsoHibasSor, KovetkezoHibasSor and ElozoHibasSor read this field directly, so they rely
        /// on that first read having happened.
        /// </summary>
        private ObservableCollection<Kuldemeny> importKuldemenyek;
        private Allapot mAktualisAllapot;
        private int mHibasDb;
        private bool mHomokora;
        private int mJavitottDb;
        /// <summary>
        /// A Clone of the edited entity, taken before ModositExecute strips any services, and
        /// handed back to KuldemenyVarazsloUtan.
        /// </summary>
        private KuldemenyEntity mModositasElottiKuldemeny;
        private ObservableCollection<OszlopHelper> mOszlopLista;

        private string mProgressHeader = "";
        /// <summary>
        /// The row being edited; it is reselected after the wizard returns or is cancelled.
        /// </summary>
        private Kuldemeny mSaveKuldemeny;
        private int mKuldemenyImportProgressBarMaxValue;
        private int mKuldemenyImportProgressBarValue;

        private RelayCommand mNextErrCommand;

        private RelayCommand mPrevErrCommand;
        /// <summary>
        /// miElsoHibasSorszam, miKivalasztottSorszam and miUtalsoHibasSorszam are 1-based positions
        /// in the list, with 0 meaning no such row.
        /// </summary>
        private int miElsoHibasSorszam;
        private int miKivalasztottSorszam;
        private int miUtalsoHibasSorszam;

        private RelayCommand modositCommand;

        private RelayCommand torolCommand;

        private RelayCommand importCommand;

        private RelayCommand exportCommand;

        private RelayCommand visszaCommand;
        #endregion

        #region Events

        /// <summary>
        /// Initialised with an empty delegate, so raising it never needs a null check.
        /// </summary>
        public event EventHandler<MoveToPostionEventArgs> MoveToPostionEvent = delegate { };
        #endregion

        #region Constructors

        /// <summary>
        /// OszlopListaFeltolt must run before the processor is built, because mOszlopLista is
        /// passed to it. Dispatcher.CurrentDispatcher captures the dispatcher of the constructing
        /// thread.
        /// </summary>
        public ucKuldemenyImportViewModel(System.Data.DataTable importalandoKuldemenyekAdatok, Feladojegyzek feladojegyzek, bool isAutoImport) : base(false)
        {
            Homokora = false;
            HibasDb = 0;
            JavitottDb = 0;
            ToroltDb = 0;
            ProgressHeader = Lokalizacio.Instance.GetUIString("FELDOLGOZAS");

            IsAutoImport = isAutoImport;
            IsAutoImportMegsem = false;
            Zaroworker = new BackgroundWorker();
            Zaroworker.DoWork += DoZaroWork;
            // BackgroundWorker raises ProgressChanged on the synchronization context it was
            // started from, so the bar property is set there.
            Zaroworker.ProgressChanged += (sender, e) => { KuldemenyImportProgressBarValue = e.ProgressPercentage; };
            Zaroworker.WorkerReportsProgress = true;
            Zaroworker.RunWorkerCompleted += worker_RunZaroWorkerCompleted;
            alapbeallitasok = new BeallitasokManager().GetAlapbeallitasok();

            importaltKuldemenyekFeldolgozoFolyamat = new BackgroundWorker();
            importaltKuldemenyekFeldolgozoFolyamat.DoWork += ImportaltAdatokFeldolgozasa;
            importaltKuldemenyekFeldolgozoFolyamat.ProgressChanged += (sender, e) => { KuldemenyImportProgressBarValue = e.ProgressPercentage; };
            importaltKuldemenyekFeldolgozoFolyamat.WorkerReportsProgress = true;
            importaltKuldemenyekFeldolgozoFolyamat.RunWorkerCompleted += ImportaltAdatokFeldolgozva;
            // CancelAsync is used by StopAutoImport; the worker would throw on CancelAsync without
            // this flag.
            importaltKuldemenyekFeldolgozoFolyamat.WorkerSupportsCancellation = true;
            OszlopListaFeltolt();
            importaltKuldemenyFeldolgozo = new KuldemenyImport(importalandoKuldemenyekAdatok, mOszlopLista, feladojegyzek, Dispatcher.CurrentDispatcher, alapbeallitasok) {IsAutoImport = isAutoImport};
            // The processor's percentages reach the progress bar by this path: ProgressRefresh,
            // then ReportProgress on the checking worker, then the ProgressChanged handler above.
            importaltKuldemenyFeldolgozo.ProgressRefresh += ImportaltKuldemenyFeldolgozoProgressRefresh;
            AktualisAllapot = Allapot.ImportalandoKuldemenyekEllenorzese;
        }

        #endregion

        #region Property

        public bool Homokora
        {
            get => mHomokora;
            private set
            {
                mHomokora = value;
                OnPropertyChanged("Homokora");
            }
        }

        public Allapot AktualisAllapot
        {
            get => mAktualisAllapot;
            private set
            {
                mAktualisAllapot = value;
                OnPropertyChanged("AktualisAllapot");
            }
        }

        /// <summary>
        /// Recomputed on every read; the HibasDb setter raises change notice for both properties.
        /// </summary>
        public string HibasDbStr => $"{Lokalizacio.Instance.GetUIString("HIBAS_SOR_DB")}: {HibasDb} {Lokalizacio.Instance.GetUIString("ROVID_DB")}.";

        public int HibasDb
        {
            get => mHibasDb;
            private set
            {
                mHibasDb = value;
                OnPropertyChanged("HibasDb");
                OnPropertyChanged("HibasDbStr");
            }
        }

        public string JavitottDbStr => $"{Lokalizacio.Instance.GetUIString("JAVITOTT_SOR_DB")}: {JavitottDb} {Lokalizacio.Instance.GetUIString("ROVID_DB")}.";

        public int JavitottDb
        {
            get => mJavitottDb;
            private set
            {
                mJavitottDb = value;
                OnPropertyChanged("JavitottDb");
                OnPropertyChanged("JavitottDbStr");
            }
        }

        public CollectionViewSource colImportKuldemenyek => mcolImportKuldemenyek;

        /// <summary>
        /// The first read decides which collection instance the view model works with from then on.
        /// </summary>
        private ObservableCollection<Kuldemeny> ImportKuldemenyek
        {
            get
            {
                if (importKuldemenyek == null) importKuldemenyek = importaltKuldemenyFeldolgozo.GetImportKuldemenyek();
                return importKuldemenyek;
            }
        }

        /// <summary>
        /// Updates miKivalasztottSorszam before notifying, so bound commands and HibaUzenet see the
        /// new position; assigning the same row does nothing.
        /// </summary>
        public Kuldemeny KivalasztottKuldemeny
        {
            get => _kivalasztott;
            set
            {
                if (_kivalasztott != value)
                {
                    _kivalasztott = value;
                    KivalasztottKuldemenySorszam();
                    OnPropertyChanged("KivalasztottKuldemeny");
                    OnPropertyChanged("HibaUzenet");
                }
            }
        }

        /// <summary>
        /// Returns an empty string when no row is selected.
        /// </summary>
        public string HibaUzenet
        {
            get
            {
                var hibauzenet = "";
                if (KivalasztottKuldemeny != null) hibauzenet = KivalasztottKuldemeny.ImportHibauzenet;
                return hibauzenet;
            }
        }

        public string ProgressHeader
        {
            get => mProgressHeader;
            private set
            {
                mProgressHeader = value;
                OnPropertyChanged("ProgressHeader");
            }
        }

        public int KuldemenyImportProgressBarMaxValue
        {
            get => mKuldemenyImportProgressBarMaxValue;
            private set
            {
                mKuldemenyImportProgressBarMaxValue = value;
                OnPropertyChanged("KuldemenyImportProgressBarMaxValue");
            }
        }
        public int KuldemenyImportProgressBarValue
        {
            get => mKuldemenyImportProgressBarValue;
            private set
            {
                mKuldemenyImportProgressBarValue = value;
                OnPropertyChanged("KuldemenyImportProgressBarValue");
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Forwards the processor's percentage into the checking worker so that it reaches the UI
        /// thread.
        /// </summary>
        private void ImportaltKuldemenyFeldolgozoProgressRefresh(object source, ProgressFrissitEventArgs e)
        {
            importaltKuldemenyekFeldolgozoFolyamat.ReportProgress(e.iPercent);
        }

        /// <summary>
        /// BackgroundWorker.RunWorkerAsync throws InvalidOperationException if the checking pass is
        /// already running.
        /// </summary>
        public void ImportFeldolgozas()
        {
            importaltKuldemenyekFeldolgozoFolyamat.RunWorkerAsync();
        }

        /// <summary>
        /// The flag is set first so that the completion handler takes its stop branch.
        /// ImportaltAdatokFeldolgozasa never reads CancellationPending, so ending the work itself
        /// depends on the processor's Megsem.
        /// </summary>
        public void StopAutoImport()
        {
            IsAutoImportMegsem = true;
            importaltKuldemenyekFeldolgozoFolyamat.CancelAsync();
            importaltKuldemenyFeldolgozo.Megsem();
        }

        /// <summary>
        /// Runs on the worker thread; the exception is returned as list element 0 rather than
        /// thrown, and null means success.
        /// </summary>
        private void ImportaltAdatokFeldolgozasa(object sender, DoWorkEventArgs e)
        {
            var vans = new List<object>();
            var ex = Feldolgozas();
            vans.Add(ex);
            e.Result = vans;
        }

        /// <summary>
        /// Runs after the checking pass. With no FALSE rows it goes straight to ImportExecute.
        /// With, say, 3 FALSE rows it raises HibasImport, clears the selection so the position is
        /// 0, and jumps to the first of them, because 0 is below the last FALSE position. An
        /// exception shows a dialog and ends the import.
        /// </summary>
        void ImportaltAdatokFeldolgozva(object sender, RunWorkerCompletedEventArgs e)
        {
            if (!IsAutoImportMegsem)
            {
                var aa = (List<object>)e.Result;

                // Makes WPF re-query every command's CanExecute, since the worker's state change
                // happened outside any input event.
                CommandManager.InvalidateRequerySuggested();
                Exception ex = (Exception)aa.ElementAt(0);

                if (ex == null)
                {
                    // Binds the view only now, after the processor has filled the rows.
                    colImportKuldemenyek.Source = ImportKuldemenyek;
                    
                    HibasDbBeallit();
                    
                    AktualisAllapot = Allapot.Bongeszes;
                    if (HibasDb == 0)
                    {
                        ImportExecute();
                        return;
                    }

                    OnHibaImport();
                    KivalasztottKuldemeny = null;
                    // With the selection null, NextErrorExecute falls into ElsoHibasSor.
                    if (NextErrorCanExecute()) NextErrorExecute();
                }
                else
                {
                    // The dialog is shown first, then the flow ends with ImportVege(false) in
                    // automatic mode or Visszalepes otherwise.
                    HibaMegjelenit(ex);
                    if (IsAutoImport)
                    {
                        OnImportVege(false, null);
                        return;
                    }
                    OnVisszalepes();
                }
            }
            else
            {
                // After StopAutoImport the worker's result is not read, and the import is reported
                // as unsuccessful with no rows.
                OnImportVege(false, null);
            }
        }

        /// <summary>
        /// Runs on the checking worker. It resets the bar to 0 of 100, builds the message table and
        /// hands it to the processor. The table starts as a copy of
        /// PartnerEllenorzes.Hibastringek(), and the initializer calls Add, so a listed key already
        /// present there would throw ArgumentException.
        /// </summary>
        public Exception Feldolgozas()
        {
            KuldemenyImportProgressBarMaxValue = 100;
            KuldemenyImportProgressBarValue = 0;

            var dicHibastringek = new Dictionary<string, string>(PartnerEllenorzes.Hibastringek())
                               {
                                   {"HIBASCIMADAT", Lokalizacio.Instance.GetUIString("HIBASCIMADAT")},
                                   {"CIMAUTOBONTOTT", Lokalizacio.Instance.GetUIString("CIMAUTOBONTOTT")},
                                   {"KULONSZOLGAUTOTOROLT", Lokalizacio.Instance.GetUIString("KULONSZOLGAUTOTOROLT")},
                                   {"HIBASPARTNERADAT", Lokalizacio.Instance.GetUIString("HIBASPARTNERADAT")},
                                   {"IMPFELDHIBA", Lokalizacio.Instance.GetUIString("IMPFELDHIBA")},
                                   {"IMPSZERKHIANY", Lokalizacio.Instance.GetUIString("IMPSZERKHIANY")},
                                   {"IMPCSAKEGESZLEHET", Lokalizacio.Instance.GetUIString("IMPCSAKEGESZLEHET")},
                                   {"ERROR", Lokalizacio.Instance.GetUIString("ERROR")},
                                   {"HIBASFIXNAP", Lokalizacio.Instance.GetUIString("HIBASFIXNAP")},
                                   {"HIBASHULLADEKKOD", Lokalizacio.Instance.GetUIString("HIBASHULLADEKKOD")}
                               };

            #region másik felugró ablak a kérdésre
            // Passed by ref so the processor can call KerdesFeltevese when it needs the user's
            // answer.
            KuldemenyImport.KerdesFelteveseDelegate delegateKerdesFeltevese = KerdesFeltevese;
            #endregion

            // The returned exception, or null, becomes element 0 of the checking worker's result.
            return importaltKuldemenyFeldolgozo.KuldemenyAdatokFeldolgozasa(dicHibastringek, ref delegateKerdesFeltevese, App.Current.AddressParser);
        }

        /// <summary>
        /// Shows a confirm dialog through the shared dialog service; the answer is stored by the
        /// ProcessTheAnswerKerdes callback, not returned from here.
        /// </summary>
        public void KerdesFeltevese()
        {
            var parameters = new Telerik.Windows.Controls.DialogParameters()
            {
                Content = new System.Windows.Controls.TextBlock() { TextWrapping = System.Windows.TextWrapping.Wrap, Text = Lokalizacio.Instance.GetUIString("IMPORTOSSZESIDOGARANCIAKERDES"), Width=250}
            };
            App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Confirm, ProcessTheAnswerKerdes);
        }
        private void ProcessTheAnswerKerdes(Telerik.Windows.Controls.WindowClosedEventArgs result)
        {
            // DialogResult is a bool?, so a closed dialog (null) counts the same as No.
            importaltKuldemenyFeldolgozo.SzuksegeseIdogarancia = result.DialogResult == true;
        }

        /// <summary>
        /// Walks the list once, counting positions from 1. For statuses [x, FALSE, x, FALSE, FALSE]
        /// it yields first 2, last 5 and HibasDb 3; with no FALSE row both positions stay 0.
        /// </summary>
        private void HibasDbBeallit()
        {
            var iSorszam = 0;
            miElsoHibasSorszam = 0;
            miUtalsoHibasSorszam = 0;
            var hibasDb = 0;
            foreach (var kud in ImportKuldemenyek)
            {
                iSorszam += 1;
                if (kud.ImportStatusz == "FALSE")
                {
                    if (miElsoHibasSorszam == 0) miElsoHibasSorszam = iSorszam;
                    miUtalsoHibasSorszam = iSorszam;
                    hibasDb += 1;
                }
            }
            HibasDb = hibasDb;
        }

        /// <summary>
        /// Wraps the exception in a HibaWindowViewModel and shows it as a Hibajelzes dialog; the
        /// close callback does nothing.
        /// </summary>
        private void HibaMegjelenit(Exception ex)
        {
            var parameters = new Telerik.Windows.Controls.DialogParameters()
            {
                Content = new HibaWindowViewModel(ex)
            };
            App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Hibajelzes, ProcessTheAnswer);

        }
        private void ProcessTheAnswer(Telerik.Windows.Controls.WindowClosedEventArgs result)
        {
        }


        /// <summary>
        /// Rebuilds mOszlopLista as a new collection from GlobalStatic's column structure, dropping
        /// any earlier instance.
        /// </summary>
        private void OszlopListaFeltolt()
        {
            #region Hivatkozás lista feltöltése
            mOszlopLista = new ObservableCollection<OszlopHelper>();
            foreach (var iElem in GlobalStatic.GetKuldemenyOszlopokSzerkezet())
            {
                mOszlopLista.Add(iElem);
            }
            #endregion
        }

        /// <summary>
        /// Maps each OszlopAzon to itself; ToDictionary throws if two columns share an OszlopAzon.
        /// </summary>
        private Dictionary<string, string> Oszlopok()
        {
            if (mOszlopLista == null)
                OszlopListaFeltolt();

            return mOszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopAzon);
        }

        /// <summary>
        /// Rebuilds the list in the order given by the dictionary values, looking rows up by their
        /// Sorszam keys. A key with no matching row adds a null entry. The collection is changed in
        /// place, so it stays the processor's list, and the faulty-row positions are recomputed
        /// afterwards.
        /// </summary>
        public void OrderKuldemenyList(Dictionary<int, int> pDicOrder)
        {
            // Example: {7:2, 3:1} is ordered by value, so the row with Sorszam 3 comes first, then
            // the row with Sorszam 7.
            var iImportKuldemenyek = new List<Kuldemeny>();
            foreach (var sorszam in pDicOrder.OrderBy(x => x.Value))
            {
                var sKuldemeny = importKuldemenyek.FirstOrDefault(x => x.Sorszam == sorszam.Key);
                iImportKuldemenyek.Add(sKuldemeny);
            }
            // Clearing and refilling the same instance keeps every binding and the processor's
            // reference pointing at it.
            importKuldemenyek.Clear();
            foreach (var kuldemeny in iImportKuldemenyek)
            {
                importKuldemenyek.Add(kuldemeny);
            }
            HibasDbBeallit();
        }

        /// <summary>
        /// Called after the wizard closes. The processor merges the edit using the pre-edit clone,
        /// then rechecks the swap packages over all rows. Only a real fix (javitas) recounts the
        /// FALSE rows and adds 1 to JavitottDb, so fixing the same row twice counts 2. The edited
        /// row is then reselected, and the selection moves to the next FALSE row after it if there
        /// is one.
        /// </summary>
        public void ImportKuldemenyekUpdate(bool javitas)
        {
            importaltKuldemenyFeldolgozo.KuldemenyVarazsloUtan(mModositasElottiKuldemeny, mSaveKuldemeny, javitas);
            importaltKuldemenyFeldolgozo.CserecsomagokEllenorzese(importaltKuldemenyFeldolgozo.GetImportKuldemenyek().ToList(), true);
            if (javitas)
            {
                HibasDbBeallit();
                JavitottDb += 1;
            }
            OnPropertyChanged("colImportKuldemenyek");
            KivalasztottKuldemeny = mSaveKuldemeny;
            if (NextErrorCanExecute()) NextErrorExecute();
        }

        /// <summary>
        /// Restores the row that was selected before editing; if it is still selected, nothing
        /// fires.
        /// </summary>
        public void ModositasCancel()
        {
            KivalasztottKuldemeny = mSaveKuldemeny;
        }


        /// <summary>
        /// Both navigation commands are created on first read and reused afterwards.
        /// </summary>
        public RelayCommand PrevErrCommand
        {
            get
            {
                return mPrevErrCommand ?? (mPrevErrCommand = new RelayCommand(
                    PrevErrorExecute,
                    PrevErrorCanExecute));
            }
        }

        public RelayCommand NextErrCommand
        {
            get
            {
                return mNextErrCommand ?? (mNextErrCommand = new RelayCommand(
                    NextErrorExecute,
                    NextErrorCanExecute));
            }
        }

        /// <summary>
        /// With no selection it starts from the first FALSE row instead of stepping back.
        /// </summary>
        private void PrevErrorExecute()
        {
            if (KivalasztottKuldemeny != null)
            {
                ElozoHibasSor();
            }
            else
            {
                ElsoHibasSor();
            }
        }

        /// <summary>
        /// Disabled when the selected position is at or before the first FALSE position. Example:
        /// first 2 and selected 2 gives disabled; selected 0 also gives disabled.
        /// </summary>
        private bool PrevErrorCanExecute()
        {
            return !ElsoSor() && HibasDb > 0 && ImportKuldemenyek.Count > 0;
        }

        /// <summary>
        /// With no selection it jumps to the first FALSE row; otherwise it moves to the next FALSE
        /// row after the selection.
        /// </summary>
        private void NextErrorExecute()
        {
            if (KivalasztottKuldemeny != null)
            {
                KovetkezoHibasSor();
            }
            else
            {
                ElsoHibasSor();
            }
        }

        /// <summary>
        /// Disabled once the selected position reaches the last FALSE position. Example: last 5 and
        /// selected 5 gives disabled.
        /// </summary>
        private bool NextErrorCanExecute()
        {
            return !UtolsoSor() && HibasDb > 0 && ImportKuldemenyek.Count > 0;
        }

        /// <summary>
        /// IndexOf returns -1 for a row not in the list, which gives position 0, the same as no
        /// selection.
        /// </summary>
        private void KivalasztottKuldemenySorszam()
        {
            if (KivalasztottKuldemeny != null)
                miKivalasztottSorszam = ImportKuldemenyek.IndexOf(KivalasztottKuldemeny) + 1;
            else
                miKivalasztottSorszam = 0;
        }

        private bool ElsoSor()
        {
            return miKivalasztottSorszam <= miElsoHibasSorszam;
        }

        private bool UtolsoSor()
        {
            return miKivalasztottSorszam >= miUtalsoHibasSorszam;
        }

        /// <summary>
        /// Selects the first FALSE row and scrolls to it; if none exists and nothing is selected,
        /// the position is reset to 0.
        /// </summary>
        private void ElsoHibasSor()
        {
            foreach (var kud in importKuldemenyek)
            {
                if (kud.ImportStatusz == "FALSE")
                {
                    KivalasztottKuldemeny = kud;
                    PozicionaljErreAKuldemenyre(kud);
                    break;
                }
            }
            if (KivalasztottKuldemeny == null) miKivalasztottSorszam = 0;
        }

        /// <summary>
        /// Sleeps 50 ms on a pool thread, then raises MoveToPostionEvent through the dispatcher of
        /// the calling thread. The view's handler therefore runs after the selection change above
        /// has been processed.
        /// </summary>
        private void PozicionaljErreAKuldemenyre(Kuldemeny oKuld)
        {
            TaskScheduler uiThread = null;
            var uiDispatcher = Dispatcher.CurrentDispatcher;
            System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.Sleep(50);
            }).ContinueWith(t =>
            {
                uiDispatcher.Invoke(new Action(() =>
                {
                    uiThread = TaskScheduler.FromCurrentSynchronizationContext();
                    if (oKuld != null) MoveToPostionEvent(this, new MoveToPostionEventArgs(oKuld));
                }));
            });
        }

        /// <summary>
        /// The FALSE test comes before the selected row sets the flag, so the selected row itself
        /// is never picked. Example: with FALSE rows at 2, 4 and 6 and row 4 selected, row 6 is
        /// chosen. If the selection is not in the list, nothing changes.
        /// </summary>
        private void KovetkezoHibasSor()
        {
            var korabbiko = false;
            foreach (var kud in importKuldemenyek)
            {
                if (kud.ImportStatusz == "FALSE")
                    if (korabbiko)
                    {
                        KivalasztottKuldemeny = kud;
                        PozicionaljErreAKuldemenyre(kud);
                        korabbiko = false;
                        break;
                    }
                if (!korabbiko && kud == KivalasztottKuldemeny)
                {
                    korabbiko = true;
                }

            }

        }

        /// <summary>
        /// Keeps the last FALSE row seen before reaching the selection. Example: with FALSE rows at
        /// 2 and 4 and row 5 selected, row 4 is chosen; if there is no earlier FALSE row, the
        /// selection stays.
        /// </summary>
        private void ElozoHibasSor()
        {
            Kuldemeny korabbiKuldemeny = null;
            foreach (var kud in importKuldemenyek)
            {
                if (kud == KivalasztottKuldemeny)
                {
                    if (korabbiKuldemeny == null) break;
                    KivalasztottKuldemeny = korabbiKuldemeny;
                    PozicionaljErreAKuldemenyre(korabbiKuldemeny);
                    break;
                }
                if (kud.ImportStatusz == "FALSE")
                {
                    korabbiKuldemeny = kud;
                }
            }
        }
        #endregion

        #region Commands

        public RelayCommand ModositCommand
        {
            get
            {
                return modositCommand ??
                       (modositCommand = new RelayCommand(
                           ModositExecute,
                           ModositCanExecute));
            }
        }

        /// <summary>
        /// The reference and the clone are saved before any change, so the clone keeps the original
        /// Szolgaltatasok. For FALSE rows, "K_CSE" is removed when the swap package was missing
        /// during import. "K_CSA" is removed, and IsCsereInverz cleared, when the base package was
        /// missing. Split drops empty items, so "A,K_CSE,,B" becomes "A,B". The wizard gets the
        /// first import partner with the same Sorszam, or null.
        /// </summary>
        void ModositExecute()
        {
            if (ModositCanExecute())
            {
                mSaveKuldemeny = KivalasztottKuldemeny;
                mModositasElottiKuldemeny = (KuldemenyEntity)KivalasztottKuldemeny.GetEntity().Clone();
                KuldemenyWizard.KuldemenyWizardMode oTypes;
                if (KivalasztottKuldemeny.ImportStatusz == "FALSE")
                {
                    if (KivalasztottKuldemeny.CsereCsomagHianyImportSoran && !string.IsNullOrEmpty(KivalasztottKuldemeny.GetEntity().Szolgaltatasok))
                    {
                        KivalasztottKuldemeny.GetEntity().Szolgaltatasok = string.Join(",", KivalasztottKuldemeny.GetEntity().Szolgaltatasok.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Where(k => k != "K_CSE"));
                    }
                    if (KivalasztottKuldemeny.AlapCsomagHianyImportSoran)
                    {
                        if (!string.IsNullOrEmpty(KivalasztottKuldemeny.GetEntity().Szolgaltatasok))
                            KivalasztottKuldemeny.GetEntity().Szolgaltatasok = string.Join(",", KivalasztottKuldemeny.GetEntity().Szolgaltatasok.Split(new char[] {','}, StringSplitOptions.RemoveEmptyEntries).Where(k=>k != "K_CSA"));
                        KivalasztottKuldemeny.IsCsereInverz = false;
                    }
                    oTypes = KuldemenyWizard.KuldemenyWizardMode.Javitas;
                }
                else
                {
                    oTypes = KuldemenyWizard.KuldemenyWizardMode.Javitas;
                }
                OnKuldemenyVarazslo(oTypes, KivalasztottKuldemeny.GetEntity(), importaltKuldemenyFeldolgozo.ImportalandoPartnerek.FirstOrDefault(p => p.Sorszam == KivalasztottKuldemeny.Sorszam));
            }
        }

        /// <summary>
        /// Only a selected FALSE row can be edited.
        /// </summary>
        private bool ModositCanExecute()
        {
            return KivalasztottKuldemeny != null && KivalasztottKuldemeny.ImportStatusz == "FALSE";
        }


        public RelayCommand TorolCommand
        {
            get
            {
                if (torolCommand == null)
                {
                    torolCommand = new RelayCommand(TorolExecute, TorolCanExecute);
                }
                return torolCommand;
            }
        }

        /// <summary>
        /// The deletion goes through the processor. The swap packages are rechecked and the FALSE
        /// positions recomputed, then the first row is selected, or none if the list is empty.
        /// </summary>
        void TorolExecute()
        {
            if (KivalasztottKuldemeny != null)
            {
                importaltKuldemenyFeldolgozo.ImportKuldemenyTorles(KivalasztottKuldemeny);
                ToroltDb += 1;
                importaltKuldemenyFeldolgozo.CserecsomagokEllenorzese(importaltKuldemenyFeldolgozo.GetImportKuldemenyek().ToList(), true);
                HibasDbBeallit();
                KivalasztottKuldemeny = ImportKuldemenyek.Count > 0 ? ImportKuldemenyek[0] : null;
                OnPropertyChanged("colImportKuldemenyek");
            }
        }

        /// <summary>
        /// Any selected row can be deleted, whatever its status.
        /// </summary>
        private bool TorolCanExecute()
        {
            return KivalasztottKuldemeny != null;
        }


        public RelayCommand ImportCommand
        {
            get
            {
                return importCommand ?? (importCommand = new RelayCommand(
                    ImportExecute,
                    ImportCanExecute));
            }
        }

        /// <summary>
        /// Runs on the closing worker. It yields [true, exception or null] after Lezar, or [false,
        /// null] when the import was stopped.
        /// </summary>
        void DoZaroWork(object sender, DoWorkEventArgs e)
        {
            var ale = new List<object>();
            Exception ex = null;
            if (!IsAutoImportMegsem)
            {
                ex = importaltKuldemenyFeldolgozo.Lezar();
                ale.Add(true);
            }
            else
            {
                ale.Add(false);
            }

            ale.Add(ex);
            e.Result = ale;
        }

        /// <summary>
        /// Clears Homokora in every case. On success the fixed count adds JavitottDb to the rows
        /// marked "AUTO": 2 fixed plus 5 AUTO rows gives 7. Automatic mode then stops, while manual
        /// mode also raises Visszalepes. A Lezar exception is wrapped with a localized prefix,
        /// keeping the original as inner exception, and shown. A stopped run only steps back.
        /// </summary>
        void worker_RunZaroWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            var parameterDga = (List<object>)e.Result;

            CommandManager.InvalidateRequerySuggested();
            Homokora = false;
            var ex = (Exception)parameterDga.ElementAt(1);

            if ((bool)parameterDga[0])
            {
                if (ex == null)
                {
                    if (IsAutoImport)
                    {
                        OnImportVege(true, ImportKuldemenyek.ToList(), JavitottDb + ImportKuldemenyek.Count(x => x.ImportStatusz == "AUTO"), ToroltDb);
                        return;
                    }
                    OnImportVege(true, ImportKuldemenyek.ToList(), JavitottDb + ImportKuldemenyek.Count(x => x.ImportStatusz == "AUTO"), ToroltDb);

                    OnVisszalepes();
                }
                else
                {
                    ex = new Exception($"{Lokalizacio.Instance.GetUIString("IMPFELDHIBA")} ({Lokalizacio.Instance.GetUIString("ERROR")}:{ex.Message})", ex);
                    HibaMegjelenit(ex);
                }
            }
            else OnVisszalepes();
        }

        /// <summary>
        /// Forwards the processor's percentage to the closing worker's ProgressChanged handler.
        /// </summary>
        private void oKuldImp_ProgressRefresh_ZARAS(object source, ProgressFrissitEventArgs e)
        {
            Zaroworker.ReportProgress(e.iPercent);
        }

        /// <summary>
        /// The sequence is: check that enough tracking numbers remain for all rows, set the header
        /// and Homokora, then start Lezar in the background. If the check fails, an alert is shown
        /// and no state changes.
        /// </summary>
        void ImportExecute()
        {
            new UnitOfWorkLocalDb();
            if (!App.Current.RagszamEllenorzes(false, true, ImportKuldemenyek.Count(), 1)) {
                MainWindow.Alert(Gui.Services.DialogService.HyperlinkDialogs.TrackingNumber(Lokalizacio.Instance.GetUIString("RAGSZAM_ELFOGYOTT")));
                return; }

            ProgressHeader = Lokalizacio.Instance.GetUIString("IMPORTALAS");
            Homokora = true;

            // The closing worker's handlers are attached once, in the constructor.
            importaltKuldemenyFeldolgozo.ProgressRefresh -= ImportaltKuldemenyFeldolgozoProgressRefresh;

            // RunWorkerAsync throws if the closing worker is already running.
            if (!IsAutoImportMegsem) Zaroworker.RunWorkerAsync();
        }

        /// <summary>
        /// Enabled only when no FALSE row remains and at least one row exists.
        /// </summary>
        private bool ImportCanExecute()
        {
            return HibasDb <= 0 && ImportKuldemenyek.Count > 0;
        }


        public RelayCommand ExportCommand
        {
            get
            {
                if (exportCommand == null)
                {
                    exportCommand = new RelayCommand(ExportExecute, ExportCanExecute);
                }
                return exportCommand;
            }
        }

        /// <summary>
        /// The export itself is left to the ExportInditas subscriber.
        /// </summary>
        void ExportExecute()
        {
            OnExportInditas();
        }

        /// <summary>
        /// Enabled only when there is at least one row.
        /// </summary>
        private bool ExportCanExecute()
        {
            return ImportKuldemenyek.Count > 0;
        }


        public RelayCommand VisszaCommand
        {
            get
            {
                return visszaCommand ?? (visszaCommand = new RelayCommand(
                    VisszaExecute,
                    VisszaCanExecute));
            }
        }

        /// <summary>
        /// Tells the processor to stop, then ends the flow: ImportVege(false) in automatic mode,
        /// otherwise Visszalepes.
        /// </summary>
        void VisszaExecute()
        {
            importaltKuldemenyFeldolgozo.Megsem();
            if (IsAutoImport)
            {
                OnImportVege(false, null);
                return;
            }
            OnVisszalepes();

        }

        private bool VisszaCanExecute()
        {
            return AktualisAllapot == Allapot.Bongeszes;
        }

        #endregion

        #region ImportVege event

        public event ImportVegeHandler ImportVege;
        /// <summary>
        /// Raises ImportVege if anyone subscribed; the counts default to 0 on the failure paths.
        /// </summary>
        protected void OnImportVege(bool sikeres, List<Kuldemeny> pKuldemenyek, int pJavitott = 0, int pTorles = 0)
        {
            ImportVege?.Invoke(this, new ImportVegeEventArgs(sikeres, pKuldemenyek, pJavitott,pTorles));
        }

        /// <summary>
        /// Kuldemenyek is a ToList copy on success and null on every failure path in this class.
        /// </summary>
        public class ImportVegeEventArgs : EventArgs
        {
            public ImportVegeEventArgs(bool sikeres, List<Kuldemeny> pKuldemenyek, int pJavitott, int pTorolt)
            {
                Sikeres = sikeres;
                Kuldemenyek = pKuldemenyek;
                Javitott = pJavitott;
                Torolt = pTorolt;
            }
            public bool Sikeres { get; set; }
            public List<Kuldemeny> Kuldemenyek { get; set; }
            public int Javitott { get; set; }
            public int Torolt { get; set; }
        }



        #endregion

        #region HibasImport event

        public event EventHandler HibasImport;
        /// <summary>
        /// Raised once per checking pass that ends with FALSE rows.
        /// </summary>
        protected void OnHibaImport()
        {
            HibasImport?.Invoke(this, EventArgs.Empty);
        }
        #endregion

        #region OnlyExportRequest event

        public delegate void OnlyExportRequestHandler(object sender, OnlyExportArgs args);

        public event OnlyExportRequestHandler ExportInditas;
        /// <summary>
        /// Passes the view model's own collection instance, not a copy, so subscribers see and
        /// affect the same rows.
        /// </summary>
        protected void OnExportInditas()
        {
            ExportInditas?.Invoke(this, new OnlyExportArgs(ImportKuldemenyek));
        }

        public class OnlyExportArgs : EventArgs
        {
            public OnlyExportArgs(ObservableCollection<Kuldemeny> kuldlist)
            {
                KuldemenyLista = kuldlist;
            }

            public ObservableCollection<Kuldemeny> KuldemenyLista { get; set; }
        }

        #endregion

        #region Visszalepes event

        /// <summary>
        /// Raised when the user goes back, after a non-automatic success, or after an error outside
        /// automatic mode.
        /// </summary>
        public event EventHandler Visszalepes;
        protected void OnVisszalepes()
        {
            Visszalepes?.Invoke(this, EventArgs.Empty);
        }
        #endregion

        #region KuldemenyVarazslo event
        public event KuldemenyWizard.KuldemenyVarazsloRequestHandler KuldemenyVarazslo;
        /// <summary>
        /// Asks the subscriber to open the wizard with the given mode, entity and import partner.
        /// </summary>
        protected void OnKuldemenyVarazslo(KuldemenyWizard.KuldemenyWizardMode pType, KuldemenyEntity pItem=null, PartnerEntity pImportPartner=null)
        {
            KuldemenyVarazslo?.Invoke(this, new KuldemenyWizard.KuldemenyWizardModel.KuldemenyWizardRequestArgs() { Item = pItem, Type = pType, ImportPartner=pImportPartner});
        }


        #endregion
    }
}
