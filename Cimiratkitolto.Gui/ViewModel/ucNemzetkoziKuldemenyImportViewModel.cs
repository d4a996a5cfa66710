/*
 * View model for reviewing and committing an import of international shipments read from a
 * DataTable. The constructor builds the column layout and a NemzetkoziKuldemenyImport processor,
 * then ImportFeldolgozas runs that processor on one background worker. On completion the resulting
 * rows are bound to colImportKuldemenyek and rows whose ImportStatusz is "FALSE" are counted; with
 * none, ImportExecute is called at once, otherwise HibasImport is raised. The user can then step
 * between erroneous rows, correct one in the wizard, delete, export or go back, and ImportExecute
 * runs a second worker that calls Lezar and reports through ImportVege or Visszalepes.
 * StopAutoImport sets IsAutoImportMegsem, which makes both completion paths skip their normal
 * outcome.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Data;
using Telerik.Windows.Controls;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard;
using System.Data;
using System.Windows.Input;
using System.Windows.Threading;
using Telerik.Windows.Controls;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model.Nemzetkozi;
using Cimiratkitolto.Gui.Services;

namespace Cimiratkitolto.Gui.ViewModel
{
    internal class ucNemzetkoziKuldemenyImportViewModel : ViewModelBase
    {
        #region Const

        /// <summary>
        /// Decides whether a finished or abandoned run raises ImportVege only, or also raises
        /// Visszalepes (or raises Visszalepes instead); it is also copied onto the processor.
        /// </summary>
        private readonly bool IsAutoImport;
        /// <summary>
        /// Set to true only by StopAutoImport; once set, ImportaltAdatokFeldolgozva reports
        /// failure, ImportExecute does not start the closing worker and DoZaroWork skips Lezar.
        /// </summary>
        private bool IsAutoImportMegsem;
        /// <summary>
        /// Runs the closing step (Lezar); it is created in the constructor but its DoWork,
        /// ProgressChanged and RunWorkerCompleted handlers are attached in ImportExecute.
        /// </summary>
        private readonly BackgroundWorker Zaroworker;
        /// <summary>
        /// Runs Feldolgozas off the UI thread; it is fully wired in the constructor and started by
        /// ImportFeldolgozas.
        /// </summary>
        private readonly BackgroundWorker importaltKuldemenyekFeldolgozoFolyamat;
        private readonly NemzetkoziKuldemenyImport importaltKuldemenyFeldolgozo;

        /// <summary>
        /// Selects both the WCIK column layout in OszlopListaFeltolt and the WCIK processing call
        /// in Feldolgozas.
        /// </summary>
        private readonly bool WCIKImport;

        /// <summary>
        /// Number of rows removed through TorolExecute, passed as the Torolt value of ImportVege
        /// after a successful close.
        /// </summary>
        private int ToroltDb;

        private int mKuldemenyImportProgressBarMaxValue;
        private int mKuldemenyImportProgressBarValue;

        #endregion

        #region Var
        /// <summary>
        /// Loaded once in the constructor and handed to the processor.
        /// </summary>
        private Alapbeallitasok alapbeallitasok;
        private NemzetkoziKuldemeny _kivalasztott;
        private Allapot mAktualisAllapot;
        /// <summary>
        /// Its Source is assigned only after processing succeeds, so until then the bound grid has
        /// no rows.
        /// </summary>
        private readonly CollectionViewSource mcolImportKuldemenyek = new CollectionViewSource();

        private ObservableCollection<NemzetkoziKuldemeny> importKuldemenyek;

        /// <summary>
        /// Recomputed from the rows by HibasDbBeallit after processing, reordering, correction and
        /// deletion.
        /// </summary>
        private int mHibasDb;

        private bool mHomokora;
        /// <summary>
        /// Incremented once per accepted wizard correction in ImportKuldemenyekUpdate.
        /// </summary>
        private int mJavitottDb;

        /// <summary>
        /// Clone of the entity taken before the wizard opens, passed with mSaveKuldemeny to
        /// KuldemenyVarazsloUtan so the processor has the pre-edit state.
        /// </summary>
        private NemzetkoziKuldemenyEntity mModositasElottiKuldemeny;
        private ObservableCollection<OszlopHelper> mOszlopLista;
        private string mProgressHeader = "";
        /// <summary>
        /// The row selected when the wizard opened; it is reselected after the wizard is accepted
        /// or cancelled.
        /// </summary>
        private NemzetkoziKuldemeny mSaveKuldemeny;
        private RelayCommand mNextErrCommand;

        private RelayCommand mPrevErrCommand;
        /// <summary>
        /// 1-based positions of the first and last "FALSE" rows, 0 when there are none;
        /// miKivalasztottSorszam is the 1-based position of the selection, 0 when nothing is
        /// selected.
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

        #region Event
        /// <summary>
        /// Starts with an empty handler, so PozicionaljErreAKuldemenyre can raise it without a null
        /// check.
        /// </summary>
        public event EventHandler<MoveToPostionEventArgs> MoveToPostionEvent = (a, b) => { };

        #endregion

        #region Konstruktor
        /// <summary>
        /// Order matters here: OszlopListaFeltolt must run before the processor is created because
        /// mOszlopLista is passed to it, and Dispatcher.CurrentDispatcher captures the dispatcher
        /// of the thread constructing this view model.
        /// </summary>
        public ucNemzetkoziKuldemenyImportViewModel(DataTable importalandoKuldemenyekAdatok, NemzetkoziFeladojegyzek feladojegyzek, bool isAutoImport, bool WCIKImport)
            : base(false)
        {
            this.WCIKImport = WCIKImport;
            Homokora = false;
            HibasDb = 0;
            JavitottDb = 0;
            ToroltDb = 0;
            ProgressHeader = Lokalizacio.Instance.GetUIString("FELDOLGOZAS");

            IsAutoImport = isAutoImport;
            IsAutoImportMegsem = false;

            Zaroworker = new BackgroundWorker();

            alapbeallitasok = new BeallitasokManager().GetAlapbeallitasok();

            importaltKuldemenyekFeldolgozoFolyamat = new BackgroundWorker();
            importaltKuldemenyekFeldolgozoFolyamat.DoWork += ImportaltAdatokFeldolgozasa;
            // BackgroundWorker raises ProgressChanged through the synchronization context of the
            // thread that called RunWorkerAsync, so the bound progress value is set there.
            importaltKuldemenyekFeldolgozoFolyamat.ProgressChanged += (sender, e) =>
                                                                      {
                                                                          KuldemenyImportProgressBarValue = e.ProgressPercentage;
                                                                      };
            importaltKuldemenyekFeldolgozoFolyamat.WorkerReportsProgress = true;
            importaltKuldemenyekFeldolgozoFolyamat.RunWorkerCompleted += ImportaltAdatokFeldolgozva;
            // Required for CancelAsync in StopAutoImport; ImportaltAdatokFeldolgozasa does not
            // read CancellationPending, so stopping the processing itself goes through the
            // processor's Megsem.
            importaltKuldemenyekFeldolgozoFolyamat.WorkerSupportsCancellation = true;

            OszlopListaFeltolt();

            importaltKuldemenyFeldolgozo = new NemzetkoziKuldemenyImport(importalandoKuldemenyekAdatok, mOszlopLista,
                                                                         feladojegyzek, Dispatcher.CurrentDispatcher,
                                                                         alapbeallitasok)
            {
                IsAutoImport = isAutoImport
            };
            // The processor reports percentages through this event, which are forwarded to the
            // worker; ImportExecute detaches this handler before closing.
            importaltKuldemenyFeldolgozo.ProgressRefresh += ImportaltKuldemenyFeldolgozoProgressRefresh;

            // VisszaCommand stays disabled in this state, so the user cannot go back until
            // processing finishes successfully.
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
        /// For HibasDb 3 this yields the HIBAS_SOR_DB text, ": 3 ", the ROVID_DB text and a period.
        /// </summary>
        public string HibasDbStr => Lokalizacio.Instance.GetUIString("HIBAS_SOR_DB") + ": " + HibasDb + " " +
                                    Lokalizacio.Instance.GetUIString("ROVID_DB") + ".";

        public int HibasDb
        {
            get => mHibasDb;
            private set
            {
                mHibasDb = value;
                OnPropertyChanged("HibasDb");
                // HibasDbStr is computed from HibasDb, so it gets its own notification here;
                // JavitottDb below follows the same pattern.
                OnPropertyChanged("HibasDbStr");
            }
        }

        public string JavitottDbStr => Lokalizacio.Instance.GetUIString("JAVITOTT_SOR_DB") + ": " + JavitottDb + " " +
                                       Lokalizacio.Instance.GetUIString("ROVID_DB") + ".";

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
        /// Other methods (ElsoHibasSor, KovetkezoHibasSor, ElozoHibasSor, OrderKuldemenyList) read
        /// the importKuldemenyek field directly, so they depend on this property having been read
        /// at least once before.
        /// </summary>
        private ObservableCollection<NemzetkoziKuldemeny> ImportKuldemenyek
        {
            get
            {
                if (importKuldemenyek == null)
                {
                    // Loaded lazily from the processor on first access. OrderKuldemenyList later
                    // reorders this list in place.
                    importKuldemenyek = importaltKuldemenyFeldolgozo.GetImportKuldemenyek();
                }

                return importKuldemenyek;
            }
        }

        public NemzetkoziKuldemeny KivalasztottKuldemeny
        {
            get => _kivalasztott;
            set
            {
                // Assigning the item already selected returns early, so no position update or
                // notifications happen.
                if (_kivalasztott == value)
                {
                    return;
                }

                _kivalasztott = value;
                // The position is recomputed before notifying, so the previous/next error commands
                // evaluate against the new selection.
                KivalasztottKuldemenySorszam();

                OnPropertyChanged("KivalasztottKuldemeny");
                // HibaUzenet is derived from the selection and has no setter, so it is notified
                // here.
                OnPropertyChanged("HibaUzenet");
            }
        }

        public string HibaUzenet
        {
            get
            {
                // Empty when nothing is selected; otherwise whatever message the processor stored
                // on the row.
                var hibaUzenet = "";
                if (KivalasztottKuldemeny != null)
                {
                    hibaUzenet = KivalasztottKuldemeny.ImportHibauzenet;
                }

                return hibaUzenet;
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

        #region ProgressBarSzar
        private void ImportaltKuldemenyFeldolgozoProgressRefresh(object source, ProgressFrissitEventArgs e)
        {
            // Called on the worker thread while the processor runs; ReportProgress works because
            // WorkerReportsProgress is set to true in the constructor.
            importaltKuldemenyekFeldolgozoFolyamat.ReportProgress(e.iPercent);
        }
        #endregion

        #region FeldolgozasosRutin
        public void ImportFeldolgozas()
        {
            // BackgroundWorker throws InvalidOperationException if it is already busy, so this
            // must not be called again while a run is in progress.
            importaltKuldemenyekFeldolgozoFolyamat.RunWorkerAsync();
        }

        public void StopAutoImport()
        {
            // The flag is set before cancelling so ImportaltAdatokFeldolgozva, which runs later,
            // takes the stopped branch.
            IsAutoImportMegsem = true;
            importaltKuldemenyekFeldolgozoFolyamat.CancelAsync();
            importaltKuldemenyFeldolgozo.Megsem();
        }

        /// <summary>
        /// Runs on the worker thread; Feldolgozas returns its exception instead of throwing, and it
        /// travels in a one-element list in e.Result, with null meaning success.
        /// </summary>
        private void ImportaltAdatokFeldolgozasa(object sender, DoWorkEventArgs e)
        {
            var li = new List<object>();

            var ex = Feldolgozas();

            li.Add(ex);

            e.Result = li;
        }

        private void ImportaltAdatokFeldolgozva(object sender, RunWorkerCompletedEventArgs e)
        {
            // When stopped, the result is ignored and ImportVege reports failure with no rows.
            if (!IsAutoImportMegsem)
            {
                var objList = (List<object>)e.Result;
                // HibasDb and the state change outside the command system here, so the WPF command
                // manager is asked to re-evaluate CanExecute.
                CommandManager.InvalidateRequerySuggested();
                var ex = (Exception)objList.ElementAt(0);

                if (ex == null)
                {
                    colImportKuldemenyek.Source = ImportKuldemenyek;
                    HibasDbBeallit();
                    AktualisAllapot = Allapot.Bongeszes;
                    // With no erroneous rows the close step starts without user review, still
                    // subject to the tracking-number check in ImportExecute.
                    if (HibasDb == 0)
                    {
                        ImportExecute();
                    }
                    else
                    {
                        OnHibaImport();
                        // HibasDb > 0 guarantees at least one row, so index 0 exists; this selects
                        // the first row, which is not necessarily an erroneous one.
                        KivalasztottKuldemeny = ImportKuldemenyek[0];
                    }
                }
                else
                {
                    HibaMegjelenit(ex);
                    // On a processing error, an automatic import ends with a failed ImportVege,
                    // while a manual import steps back.
                    if (IsAutoImport)
                    {
                        OnImportVege(false, null);
                    }
                    else
                    {
                        OnVisszalepes();
                    }
                    
                }
            }
            else
                OnImportVege(false, null);
        }

        public Exception Feldolgozas()
        {
            Exception ex = null;

            // The processor reports percentages, so the bar maximum is fixed at 100.
            KuldemenyImportProgressBarMaxValue = 100;
            KuldemenyImportProgressBarValue = 0;

            // Passed by reference so the processor can call KerdesFeltevese to ask the user a
            // question during processing.
            NemzetkoziKuldemenyImport.KerdesFelteveseDelegate kerdesFeltevese = KerdesFeltevese;

            if (WCIKImport)
            {
                // Both variants receive the application's AddressParser; only the processing
                // method differs.
                ex = importaltKuldemenyFeldolgozo.KuldemenyAdatokFeldolgozasa_WCIK(ref kerdesFeltevese, App.Current.AddressParser);
            }
            else
            {
                ex = importaltKuldemenyFeldolgozo.KuldemenyAdatokFeldolgozasa(ref kerdesFeltevese, App.Current.AddressParser);
            }

            return ex;
        }

        /// <summary>
        /// Shows a confirmation dialog; the answer is not returned here but stored on the processor
        /// by ProcessTheAnswerKerdes.
        /// </summary>
        public void KerdesFeltevese()
        {
            var dialogParam = new DialogParameters
            {
                Content = new System.Windows.Controls.TextBlock
                {
                    TextWrapping = System.Windows.TextWrapping.Wrap,
                    Text = Lokalizacio.Instance.GetUIString("IMPORTOSSZESIDOGARANCIAKERDES"),
                    Width = 250
                }
            };
            App.Current.SharedDialogService.ShowWindow(dialogParam, DialogWindowType.Confirm, ProcessTheAnswerKerdes);
        }

        private void ProcessTheAnswerKerdes(WindowClosedEventArgs result)
        {
            // DialogResult is a nullable bool, so a closed dialog (null) counts the same as a
            // refusal.
            importaltKuldemenyFeldolgozo.SzuksegeseIdogarancia = result.DialogResult == true;
        }

        /// <summary>
        /// Single pass over the rows counting "FALSE" statuses and recording first and last
        /// positions; for statuses X, FALSE, X, FALSE the result is first 2, last 4 and HibasDb 2.
        /// </summary>
        private void HibasDbBeallit()
        {
            var sorszam = 0;
            miElsoHibasSorszam = 0;
            miUtalsoHibasSorszam = 0;
            var pHibas = 0;
            foreach (var kld in ImportKuldemenyek)
            {
                sorszam++;
                // Only the exact, case-sensitive string "FALSE" marks an erroneous row.
                if (kld.ImportStatusz != "FALSE")
                {
                    continue;
                }

                if (miElsoHibasSorszam == 0)
                {
                    miElsoHibasSorszam = sorszam;
                }

                miUtalsoHibasSorszam = sorszam;
                pHibas++;
            }

            HibasDb = pHibas;
        }

        private void HibaMegjelenit(Exception ex)
        {
            // The exception is wrapped in a HibaWindowViewModel and shown as an error dialog;
            // ProcessTheAnswer ignores how it is closed.
            DialogParameters dlgParam = new DialogParameters
            {
                Content = new HibaWindowViewModel(ex)
            };

            App.Current.SharedDialogService.ShowWindow(dlgParam, DialogWindowType.Hibajelzes, ProcessTheAnswer);
        }

        private void ProcessTheAnswer(WindowClosedEventArgs result)
        {
        }

        private void OszlopListaFeltolt()
        {
            // Rebuilt from scratch, so calling it again replaces the previous list rather than
            // appending to it.
            mOszlopLista = new ObservableCollection<OszlopHelper>();
            if (WCIKImport)
            {
                foreach (var oszlopSzerk in GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet_WCIK())
                {
                    mOszlopLista.Add(oszlopSzerk);
                }
            }
            else
            {
                foreach (var oszlopSzerk in GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet())
                {
                    mOszlopLista.Add(oszlopSzerk);
                }
            }
        }

        private Dictionary<string, string> Oszlopok()
        {
            if (mOszlopLista == null)
            {
                OszlopListaFeltolt();
            }

            // Maps each column identifier to itself; ToDictionary throws ArgumentException if two
            // columns share an OszlopAzon.
            return mOszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopAzon);
        }

        /// <summary>
        /// pDicOrder maps a row's Sorszam to its new position; for {5:2, 7:1} the list becomes row
        /// 7 then row 5. Rows missing from the dictionary are dropped, and a Sorszam with no
        /// matching row adds null.
        /// </summary>
        public void OrderKuldemenyList(Dictionary<int, int> pDicOrder)
        {
            var listKuld = new List<NemzetkoziKuldemeny>();
            foreach (var sorszam in pDicOrder.OrderBy(x => x.Value))
            {
                var kuld = importKuldemenyek.FirstOrDefault(x => x.Sorszam == sorszam.Key);
                listKuld.Add(kuld);
            }

            // The same collection instance is cleared and refilled, so the view bound to it keeps
            // its reference.
            importKuldemenyek.Clear();
            foreach (var kuld in listKuld)
            {
                importKuldemenyek.Add(kuld);
            }
            // Positions changed, so the first and last erroneous row positions must be recomputed.
            HibasDbBeallit();
        }

        public void ImportKuldemenyekUpdate(bool javitas)
        {
            // The processor receives the pre-edit clone and the edited row; javitas tells it
            // whether the wizard result was accepted.
            importaltKuldemenyFeldolgozo.KuldemenyVarazsloUtan(mModositasElottiKuldemeny, mSaveKuldemeny, javitas);
            if (javitas)
            {
                HibasDbBeallit();
                // Each accepted correction counts once, whether or not it cleared the row's error.
                JavitottDb++;
            }
            
            OnPropertyChanged("colImportKuldemenyek");
            // mSaveKuldemeny is usually still the selection, in which case the equality check in
            // the setter suppresses notifications.
            KivalasztottKuldemeny = mSaveKuldemeny;
        }

        public void ModositasCancel()
        {
            KivalasztottKuldemeny = mSaveKuldemeny; //Visszaálltjuk a korábbi adatot
        }
        #endregion

        #region ParancsVezerles

        #region NextError

        public RelayCommand PrevErrCommand
        {
            get
            {
                // Created on first access and reused afterwards; the same pattern applies to the
                // other commands.
                return mPrevErrCommand ?? (mPrevErrCommand = new RelayCommand(PrevErrorExecute, PrevErrorCanExecute));
            }
        }

        public RelayCommand NextErrCommand
        {
            get
            {
                return mNextErrCommand ?? (mNextErrCommand = new RelayCommand(NextErrorExecute, NextErrorCanExecute));
            }
        }

        private void PrevErrorExecute()
        {
            // With a selection it moves backwards; without one it jumps to the first erroneous
            // row.
            if (KivalasztottKuldemeny != null)
            {
                ElozoHibasSor();
            }
            else
            {
                ElsoHibasSor();
            }
        }

        private bool PrevErrorCanExecute()
        {
            // Disabled when the selection is at or before the first erroneous row; with the first
            // error at 3 and the selection at 5 it is enabled, and with nothing selected (position
            // 0) it is always disabled.
            return ElsoSor() == false && HibasDb > 0 && ImportKuldemenyek.Count > 0;
        }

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

        private bool NextErrorCanExecute()
        {
            // With nothing selected the position is 0, so this is enabled whenever an erroneous
            // row exists, and NextErrorExecute then jumps to the first one.
            return UtolsoSor() == false && HibasDb > 0 && ImportKuldemenyek.Count > 0;
        }

        private void KivalasztottKuldemenySorszam()
        {
            if (KivalasztottKuldemeny == null)
            {
                miKivalasztottSorszam = 0;
                return;
            }
            // IndexOf is 0-based, so adding 1 gives the 1-based position; a row not in the list
            // yields 0.
            miKivalasztottSorszam = ImportKuldemenyek.IndexOf(KivalasztottKuldemeny) + 1;
        }

        private bool ElsoSor()
        {
            return miKivalasztottSorszam <= miElsoHibasSorszam;
        }

        private bool UtolsoSor()
        {
            return miKivalasztottSorszam >= miUtalsoHibasSorszam;
        }

        private void ElsoHibasSor()
        {
            // Selects the first "FALSE" row without raising MoveToPostionEvent, unlike the next
            // and previous steps.
            foreach (var kuld in importKuldemenyek)
            {
                if (kuld.ImportStatusz != "FALSE")
                {
                    continue;
                }

                KivalasztottKuldemeny = kuld;
                break;
            }

            // Reached when no erroneous row exists and nothing was selected, leaving the position
            // at 0.
            if (KivalasztottKuldemeny == null)
            {
                miKivalasztottSorszam = 0;
            }
        }

        private void PozicionaljErreAKuldemenyre(NemzetkoziKuldemeny oKuld)
        {
            TaskScheduler uiThread = null;
            // A thread-pool task waits about 50 ms, then the continuation raises
            // MoveToPostionEvent on the UI thread through Dispatcher.Invoke, after the selection
            // change has already been applied.
            Task.Factory.StartNew(delegate
            {
                Thread.Sleep(50);
            }).ContinueWith(t =>
                {
                    App.Current.Dispatcher.Invoke((Action)(() =>
                    {
                        uiThread = TaskScheduler.FromCurrentSynchronizationContext();
                        if (oKuld != null)
                        {
                            MoveToPostionEvent(this, new MoveToPostionEventArgs(oKuld));
                        }
                    }));
                });
        }

        /// <summary>
        /// Walks the rows, setting the flag when it reaches the selected row; the first "FALSE" row
        /// after it is selected. For A(FALSE), B(selected), C, D(FALSE) it picks D; with no later
        /// error the selection stays.
        /// </summary>
        private void KovetkezoHibasSor()
        {
            var bElozoHiba = false;
            foreach (var kuld in importKuldemenyek)
            {
                if (kuld.ImportStatusz == "FALSE")
                {
                    if (bElozoHiba)
                    {
                        KivalasztottKuldemeny = kuld;
                        PozicionaljErreAKuldemenyre(kuld);
                        bElozoHiba = false;
                        break;
                    }
                }

                // This check comes after the status check, so the selected row itself is never
                // chosen as its own next error.
                if (bElozoHiba == false && kuld == KivalasztottKuldemeny)
                {
                    bElozoHiba = true;
                }
            }
        }

        /// <summary>
        /// Remembers the most recent "FALSE" row seen before reaching the selected row; for
        /// A(FALSE), B, C(selected) it picks A, and with no earlier error nothing changes.
        /// </summary>
        private void ElozoHibasSor()
        {
            NemzetkoziKuldemeny oHibasElotti = null;

            foreach (var kuld in importKuldemenyek)
            {
                if (kuld == KivalasztottKuldemeny)
                {
                    if (oHibasElotti == null)
                    {
                        break;
                    }

                    KivalasztottKuldemeny = oHibasElotti;
                    PozicionaljErreAKuldemenyre(oHibasElotti);
                    break;

                }

                if (kuld.ImportStatusz == "FALSE")
                {
                    oHibasElotti = kuld;
                    continue;
                }
            }
        }
        #endregion

        #region Modosit

        public RelayCommand ModositCommand
        {
            get
            {
                return modositCommand ?? (modositCommand = new RelayCommand(ModositExecute, ModositCanExecute));
            }
        }

        private void ModositExecute()
        {
            // Execute can be invoked without the command system checking first, so the guard is
            // repeated here.
            if (!ModositCanExecute())
            {
                return;
            }
            // The row's Tipus is refreshed from the entity's Alapszolgaltatas before the wizard
            // sees it.
            KivalasztottKuldemeny.Tipus = KivalasztottKuldemeny.GetEntity().Alapszolgaltatas;
            mSaveKuldemeny = KivalasztottKuldemeny;

            // Snapshot taken before the wizard can change the entity, kept for
            // ImportKuldemenyekUpdate.
            mModositasElottiKuldemeny = (NemzetkoziKuldemenyEntity)KivalasztottKuldemeny.GetEntity().Clone();

            Wizard.KuldemenyWizard.KuldemenyWizardMode type;

            if (KivalasztottKuldemeny.ImportStatusz == "FALSE")
            {
                type = Wizard.KuldemenyWizard.KuldemenyWizardMode.Javitas;
            }
            else
            {
                type = Wizard.KuldemenyWizard.KuldemenyWizardMode.Javitas;
            }
            // The partner is matched by Sorszam and is null when the processor has none for this
            // row.
            OnKuldemenyVarazslo(type, KivalasztottKuldemeny.GetEntity(), importaltKuldemenyFeldolgozo.ImportalandoPartnerek.FirstOrDefault(p => p.Sorszam == KivalasztottKuldemeny.Sorszam), KivalasztottKuldemeny.InfoMessages);
        }

        private bool ModositCanExecute()
        {
            // Only rows marked "FALSE" can be opened for correction.
            return KivalasztottKuldemeny != null && KivalasztottKuldemeny.ImportStatusz == "FALSE";
        }
        #endregion

        #region Torol

        public RelayCommand TorolCommand =>
            torolCommand ?? (torolCommand = new RelayCommand(TorolExecute, TorolCanExecute));

        private void TorolExecute()
        {
            // Any selected row can be deleted, erroneous or not; afterwards the selection moves to
            // the first remaining row, or null when none remain.
            if (KivalasztottKuldemeny != null)
            {
                importaltKuldemenyFeldolgozo.ImportKuldemenyTorles(KivalasztottKuldemeny);
                ToroltDb++;
                HibasDbBeallit();
                KivalasztottKuldemeny = ImportKuldemenyek.Count > 0 ? ImportKuldemenyek[0] : null;
                OnPropertyChanged("colImportKuldemenyek");
            }
        }

        private bool TorolCanExecute()
        {
            return KivalasztottKuldemeny != null;
        }
        #endregion

        #region Import

        public RelayCommand ImportCommand
        {
            get
            {
                return importCommand ?? (importCommand = new RelayCommand(ImportExecute, ImportCanExecute));
            }
        }

        /// <summary>
        /// Runs on the closing worker's thread; e.Result is a two-element list of [whether Lezar
        /// ran, exception or null].
        /// </summary>
        private void DoZaroWork(object sender, DoWorkEventArgs e)
        {
            var li = new List<object>();

            Exception ex = null;

            if (!IsAutoImportMegsem)
            {
                ex = importaltKuldemenyFeldolgozo.Lezar();
                li.Add(true);
            }
            else
            {
                li.Add(false);
            }
            
            li.Add(ex);

            e.Result = li;
        }

        /// <summary>
        /// Reads the list built by DoZaroWork: index 0 is the ran-flag, index 1 the exception.
        /// </summary>
        private void worker_RunZaroWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            var objList = (List<object>)e.Result;
            CommandManager.InvalidateRequerySuggested();
            Homokora = false;
            var ex = (Exception)objList.ElementAt(1);
            if ((bool)objList[0] == true)
            {
                if (ex == null)
                {
                    if (IsAutoImport)
                    {
                        // Javitott counts corrected rows plus rows with status "AUTO"; 2
                        // corrections and 3 AUTO rows report 5.
                        OnImportVege(true, ImportKuldemenyek.ToList(), JavitottDb + ImportKuldemenyek.Count(x => x.ImportStatusz == "AUTO"), ToroltDb);
                    }
                    else
                    {
                        OnImportVege(true, ImportKuldemenyek.ToList(), JavitottDb + ImportKuldemenyek.Count(x => x.ImportStatusz == "AUTO"), ToroltDb);
                        OnVisszalepes();
                    }
                    
                }
                else
                {
                    // The original exception is kept as the inner exception under a localized
                    // import-error message; the user stays on this view.
                    ex = new Exception(
                            Logic.ErrorMessageProvider.GetErrorMessages().HibaTortentAzImportFeldolgozasaKozben + " (" + Lokalizacio.Instance.GetUIString("ERROR") + ":" +
                            ex.Message + ")", ex);
                    HibaMegjelenit(ex);
                }

            }
            else
            {
                // When stopped, no ImportVege is raised here; the view only steps back.
                OnVisszalepes();
            }
        }

        private void oKuldImp_ProgressRefresh_ZARAS(object source, ProgressFrissitEventArgs e)
        {
            // Forwards to the closing worker, whose WorkerReportsProgress is set in ImportExecute.
            Zaroworker.ReportProgress(e.iPercent);
        }

        private void ImportExecute()
        {
            var uow = new UnitOfWorkLocalDb();

            // If the tracking-number check fails, an alert is shown and nothing is committed; the
            // rows stay in browsing state.
            if (!App.Current.RagszamEllenorzes(false, true, ImportKuldemenyek.Count, 2)) //Ellenőrzés: Ragszámok
            {
                MainWindow.Alert(Services.DialogService.HyperlinkDialogs.TrackingNumber(Lokalizacio.Instance.GetUIString("RAGSZAM_ELFOGYOTT")));
                return;
            }

            ProgressHeader = Lokalizacio.Instance.GetUIString("IMPORTALAS");
            //Egyelőre a Progressbar header
            Homokora = true;
            // Removing before adding keeps a single subscription when ImportExecute runs more than
            // once.
            Zaroworker.DoWork -= DoZaroWork;
            Zaroworker.DoWork += DoZaroWork;
            Zaroworker.ProgressChanged += (sender, e) =>
                                          {
                                              KuldemenyImportProgressBarValue = e.ProgressPercentage;
                                          };

            Zaroworker.WorkerReportsProgress = true;

            Zaroworker.RunWorkerCompleted -= worker_RunZaroWorkerCompleted;
            Zaroworker.RunWorkerCompleted += worker_RunZaroWorkerCompleted;

            // Processor progress is no longer relayed to the processing worker, which has already
            // finished.
            importaltKuldemenyFeldolgozo.ProgressRefresh -= ImportaltKuldemenyFeldolgozoProgressRefresh;

            // When the import was stopped, the closing worker is never started and no completion
            // handler runs.
            if (!IsAutoImportMegsem)
                Zaroworker.RunWorkerAsync();
        }

        private bool ImportCanExecute()
        {
            // Enabled only when no erroneous rows remain and there is at least one row.
            return HibasDb <= 0 && ImportKuldemenyek.Count > 0;
        }

        #endregion

        #region Export

        public RelayCommand ExportCommand
        {
            get
            {
                return exportCommand ?? (exportCommand = new RelayCommand(ExportExecute, ExportCanExecute));
            }
        }

        private void ExportExecute()
        {
            // Subscribers receive the live collection, not a copy.
            OnExportInditas();
        }

        private bool ExportCanExecute()
        {
            return ImportKuldemenyek.Count > 0;
        }
        #endregion

        #region Vissza

        public RelayCommand VisszaCommand
        {
            get
            {
                return visszaCommand ?? (visszaCommand = new RelayCommand(VisszaExecute, VisszaCanExecute));
            }
        }

        private void VisszaExecute()
        {
            // The processor is told to abandon the import before leaving, in both branches.
            importaltKuldemenyFeldolgozo.Megsem();
            if (IsAutoImport)
            {
                OnImportVege(false, null);
            }
            else
            {
                OnVisszalepes();
            }
        }

        private bool VisszaCanExecute()
        {
            // Enabled only after processing has succeeded and the rows are shown.
            return AktualisAllapot == Allapot.Bongeszes;
        }
        #endregion
        #endregion

        #region ImportLeirasok

        /// <summary>
        /// Within this view model only ImportalandoKuldemenyekEllenorzese (constructor) and
        /// Bongeszes (after successful processing) are assigned.
        /// </summary>
        public enum Allapot
        {
            Bongeszes,
            KuldemenyModositas,
            KuldemenyTorles,
            Export,
            ImportalandoKuldemenyekEllenorzese
        }

        public delegate void ImportVegeHandler(object sender, NemzetkoziImportVegeEventArgs args);

        public event ImportVegeHandler ImportVege;

        /// <summary>
        /// Carries the outcome of the import: on failure the list is null and both counts are 0.
        /// </summary>
        public class NemzetkoziImportVegeEventArgs : EventArgs
        {
            public NemzetkoziImportVegeEventArgs(bool sikeres, List<NemzetkoziKuldemeny> pKuldemenyek, int pJavitott, int pTorolt)
            {
                Sikeres = sikeres;
                Kuldemenyek = pKuldemenyek;
                Javitott = pJavitott;
                Torolt = pTorolt;
            }

            public bool Sikeres { get; set; }

            public List<NemzetkoziKuldemeny> Kuldemenyek { get; set; }

            public int Javitott { get; set; }

            public int Torolt { get; set; }
        }

        /// <summary>
        /// Counts default to 0, which every failure call relies on.
        /// </summary>
        protected void OnImportVege(bool sikeres, List<NemzetkoziKuldemeny> pKuldemenyek, int pJavitott = 0, int pTorles = 0)
        {
            if (ImportVege != null)
            {
                ImportVege(this, new NemzetkoziImportVegeEventArgs(sikeres, pKuldemenyek, pJavitott, pTorles));
            }
        }

        public event EventHandler HibasImport;

        /// <summary>
        /// Raised after processing when erroneous rows remain, before the first row is selected.
        /// </summary>
        protected void OnHibaImport()
        {
            HibasImport?.Invoke(this, EventArgs.Empty);
        }

        public delegate void OnlyExportRequestHandler(object sender, OnlyExportArgs args);

        public event OnlyExportRequestHandler ExportInditas;

        public class OnlyExportArgs : EventArgs
        {
            public OnlyExportArgs(ObservableCollection<NemzetkoziKuldemeny> kuldlist)
            {
                KuldemenyLista = kuldlist;
            }

            public ObservableCollection<NemzetkoziKuldemeny> KuldemenyLista { get; set; }
        }

        protected void OnExportInditas()
        {
            if (ExportInditas != null)
            {
                ExportInditas(this,
                              new OnlyExportArgs(ImportKuldemenyek));
            }
        }

        public event EventHandler Visszalepes;

        protected void OnVisszalepes()
        {
            if (Visszalepes != null)
            {
                Visszalepes(this, EventArgs.Empty);
            }
        }

        //Update Küldemény
        public event NemzetkoziKuldemenyVarazsloRequestHandler KuldemenyVarazslo;

        /// <summary>
        /// Packs the entity, wizard mode, matched partner and info messages into a wizard request;
        /// without subscribers nothing happens.
        /// </summary>
        protected void OnKuldemenyVarazslo(Wizard.KuldemenyWizard.KuldemenyWizardMode pType,
            NemzetkoziKuldemenyEntity pItem = null, Cimiratkitolto.Model.Nemzetkozi.NemzetkoziPartnerEntity pImportPartner = null, Dictionary<string, string> infoMessages = null)
        {
            if (KuldemenyVarazslo != null)
            {
                KuldemenyVarazslo(this,
                                  new NemzetkoziKuldemenyWizardModel.NemzetkoziKuldemenyWizardRequestArgs()
                                  {
                                      Item = pItem,
                                      Type = pType,
                                      ImportPartner = pImportPartner,
                                      InfoMessages = infoMessages
                                  });
            }
        }
        #endregion
    }
}
