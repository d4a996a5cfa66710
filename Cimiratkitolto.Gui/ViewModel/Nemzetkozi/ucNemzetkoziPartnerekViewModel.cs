/*
 * Drives the international partner screen: browsing and editing partners and their addresses,
 * deleting them, and importing partners from CSV, XLS, XLSX or XML files. Commands only raise
 * events, and the constructor wires those events to private handlers that do the work. The
 * handlers hold a shared partner-import lock and use AktualisAllapot as a state machine; returning
 * to Bongeszes releases the lock. An import runs in this order: the export/import tile hands over
 * the file, a BackgroundWorker loads it into POCOs and checks them in parallel, and the completion
 * handler builds the bindable row collection. The user can then fix, delete or save the rows, and
 * saving runs on a second background pass.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Timers;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Threading;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nemzetkozi;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Telerik.Windows.Controls;
using static Cimiratkitolto.Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes;
using System.Collections;
using System.IO;
using System.Xml;
using System.Windows.Data;
using static Cimiratkitolto.Gui.ViewModel.Nemzetkozi.ucNemzetkoziPartnerekViewModel;
using System.Security.Cryptography;
using System.Data;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
    /// <summary>
    /// View model for the partner master tile, exposing its UI state as dependency properties so
    /// XAML can bind to them. It derives from DependencyObject, so GetValue and SetValue must run
    /// on the thread that created it. Background work therefore posts its updates back through
    /// Dispatcher.Invoke.
    /// </summary>
    internal class ucNemzetkoziPartnerekViewModel : DependencyObject
    {
        #region Variables
        /// <summary>
        /// Lock taken by every editing, deleting or import action; it is created in the constructor
        /// before AktualisAllapot is first set, because that setter reads it.
        /// </summary>
        private readonly ILock _partnerLock;

        /// <summary>
        /// File chosen on the export/import tile; null until that tile reports its parameters, and
        /// the check worker returns at once while it is null.
        /// </summary>
        private ImportFile? ImportalandoFajl = null;
        /// <summary>
        /// Import rows shown in the grid. While null, the check worker loads the file; once filled,
        /// a later check pass re-reads the rows from here instead.
        /// </summary>
        private ObservableCollection<NemzetkoziPartnerImportItem> ImportalandoPartnerTetelek = null;
        /// <summary>
        /// Shared by the check pass and the save pass; each pass assigns a new worker, so only one
        /// pass's handlers are attached to any given instance.
        /// </summary>
        private System.ComponentModel.BackgroundWorker ImportalandoPartnerekEllenorzeseWorker;
        /// <summary>
        /// Data access for partners and addresses; recreated when the tile is maximized so later
        /// reads start from a fresh manager.
        /// </summary>
        private NemzetkoziPartnerAdatokManager PartnerAdatokManager = null;
        /// <summary>
        /// Optional callback that lets the view rebuild its detail control for a new detail view
        /// model before PartnerAdatokDataContext is replaced.
        /// </summary>
        internal Action<ucNemzetkoziPartnerAdatokViewModel> ReloadPartnerAdatokControl;

        /// <summary>
        /// Count of rows checked so far in the parallel pass; incremented with Interlocked and used
        /// as the progress bar value.
        /// </summary>
        int _importBgEllenorzottDarab = 0;
        /// <summary>
        /// Plain POCO copies of the import rows for background threads; the loaders fill it, the
        /// check pass validates it, and the save pass sends only the rows without errors.
        /// </summary>
        List<NemzetkoziPartnerImportItemPOCO> _importBgPartnerTetelek = null;
        #endregion


        #region Dependency Properties
        /// <summary>
        /// Address list bound to the main grid; ReloadCimadatok and the manager calls replace it as
        /// a whole instead of changing it in place.
        /// </summary>
        public static DependencyProperty CimadatokProperty = DependencyProperty.Register("Cimadatok", typeof(List<NemzetkoziCimekEntity>), typeof(ucNemzetkoziPartnerekViewModel));
        public static DependencyProperty HibaLabelTextProperty = DependencyProperty.Register("HibaLabelText", typeof(string), typeof(ucNemzetkoziPartnerekViewModel));
        /// <summary>
        /// Current screen state. Bindings and the SetValue calls in this class bypass the CLR
        /// setter below, so only assignments through the property can release the lock.
        /// </summary>
        public static DependencyProperty AktualisAllapotProperty = DependencyProperty.Register("AktualisAllapot", typeof(Allapot), typeof(ucNemzetkoziPartnerekViewModel));
        /// <summary>
        /// Selected rows of the address grid, rebuilt as a typed collection by
        /// SetKivalasztottCimadatok; the handlers use element 0 as the row being acted on.
        /// </summary>
        public static DependencyProperty KivalasztottCimadatokProperty = DependencyProperty.Register("KivalasztottCimadatok", typeof(ObservableCollection<NemzetkoziCimekEntity>),
            typeof(ucNemzetkoziPartnerekViewModel), new PropertyMetadata(OnKivalasztottCimadatokPropertyChanged));
        public static DependencyProperty CimekEntityProperty = DependencyProperty.Register("CimekEntity", typeof(NemzetkoziCimekEntity), typeof(ucNemzetkoziPartnerekViewModel));
        public static DependencyProperty PartnerEntityProperty = DependencyProperty.Register("PartnerEntity", typeof(NemzetkoziPartnerEntity), typeof(ucNemzetkoziPartnerekViewModel));
        public static DependencyProperty PartnerAdatokDataContextProperty = DependencyProperty.Register("PartnerAdatokDataContext", typeof(ucNemzetkoziPartnerAdatokViewModel), typeof(ucNemzetkoziPartnerekViewModel),
            new PropertyMetadata(OnPartnerAdatokDataContextPropertyChanged));
        public static DependencyProperty PartnerExpImpTileViewModelProperty = DependencyProperty.Register("PartnerExpImpTileViewModel",
            typeof(ucNemzetkoziPartnerExpImpTileViewModel), typeof(ucNemzetkoziPartnerekViewModel), new PropertyMetadata(OnPartnerExpImpTileViewModelPropertyChanged));
        public static DependencyProperty ErvenyesPartnerEsCimadatProperty = DependencyProperty.Register("ErvenyesPartnerEsCimadat", typeof(bool), typeof(ucNemzetkoziPartnerekViewModel),
            new PropertyMetadata(OnErvenyesPartnerEsCimadatPropertyChanged));
        /// <summary>
        /// Wraps ImportalandoPartnerTetelek for the import grid. Its View must be refreshed after
        /// rows change in place, because the rows themselves are edited without any collection
        /// change.
        /// </summary>
        public static readonly DependencyProperty ImportalandoPartnerTetelekCVSProperty = DependencyProperty.Register("ImportalandoPartnerTetelekCVS", typeof(CollectionViewSource),
            typeof(ucNemzetkoziPartnerekViewModel));
        /// <summary>
        /// Selected rows of the import grid; the edit and delete handlers act on element 0 or on
        /// the whole set.
        /// </summary>
        public static readonly DependencyProperty KivalasztottImportTetelekProperty = DependencyProperty.Register("KivalasztottImportTetelek", typeof(ObservableCollection<NemzetkoziPartnerImportItem>),
            typeof(ucNemzetkoziPartnerekViewModel));
        public static readonly DependencyProperty ImportalandoPartnerTetelekMentesVisibilityProperty = DependencyProperty.Register("ImportalandoPartnerTetelekMentesVisibility",
            typeof(Visibility), typeof(ucNemzetkoziPartnerekViewModel));
        public static readonly DependencyProperty ImportalandoPartnerTetelekMegsemVisibilityProperty = DependencyProperty.Register("ImportalandoPartnerTetelekMegsemVisibility",
            typeof(Visibility), typeof(ucNemzetkoziPartnerekViewModel));
        /// <summary>
        /// Progress value and maximum for the import check; both are written from the background
        /// worker through Dispatcher.Invoke.
        /// </summary>
        public static readonly DependencyProperty PartnerImportProgressBarValueProperty = DependencyProperty.Register("PartnerImportProgressBarValue",
            typeof(int), typeof(ucNemzetkoziPartnerekViewModel));
        public static readonly DependencyProperty PartnerImportProgressBarMaxValueProperty = DependencyProperty.Register("PartnerImportProgressBarMaxValue",
            typeof(int), typeof(ucNemzetkoziPartnerekViewModel));
        /// <summary>
        /// Busy flag shown while the save pass runs; it is set before the worker starts and cleared
        /// in its completion handler.
        /// </summary>
        public static readonly DependencyProperty HomokoraProperty = DependencyProperty.Register("Homokora",
            typeof(bool), typeof(ucNemzetkoziPartnerekViewModel));
        public static readonly DependencyProperty ProgressHeaderProperty = DependencyProperty.Register("ProgressHeader",
            typeof(string), typeof(ucNemzetkoziPartnerekViewModel));
        /// <summary>
        /// Recomputed every 30 seconds by the timer that RefreshCommand creates, so it only starts
        /// updating once something has read that command.
        /// </summary>
        public static readonly DependencyProperty RefreshEnabledProperty = DependencyProperty.Register("RefreshEnabled",
            typeof(bool), typeof(ucNemzetkoziPartnerekViewModel));
        /// <summary>
        /// Header text of the import grid; it is set through SetValue at start-up and in
        /// ImportMemoryClean.
        /// </summary>
        public static readonly DependencyProperty ImportalandoPartnerTetelekFejlecProperty = DependencyProperty.Register("ImportalandoPartnerTetelekFejlec",
            typeof(string), typeof(ucNemzetkoziPartnerekViewModel));
        #endregion


        #region Properties
        /// <summary>
        /// Raised with the first faulty import row so the view can scroll to it. It starts with an
        /// empty handler, so raising it needs no null check.
        /// </summary>
        public event EventHandler<MoveToPostionEventArgs> MoveToPostionEvent = (a, b) => { };

        public IList<NemzetkoziCimekEntity> Cimadatok
        {
            get { return (IList<NemzetkoziCimekEntity>)GetValue(CimadatokProperty); }
            set { SetValue(CimadatokProperty, value); }
        }

        public String HibaLabelText
        {
            get { return (String)GetValue(HibaLabelTextProperty); }
            set { SetValue(HibaLabelTextProperty, value); }
        }

        public Allapot AktualisAllapot
        {
            get { return (Allapot)GetValue(AktualisAllapotProperty); }
            // Writes the state and, when the new state is Bongeszes, releases the lock if it is
            // held. Every path that ends an edit or an import therefore just assigns Bongeszes.
            set
            {
                SetValue(AktualisAllapotProperty, value);

                if (value == Allapot.Bongeszes && _partnerLock.isLocked())
                {
                    _partnerLock.release();
                }
            }
        }

        public ObservableCollection<NemzetkoziCimekEntity> KivalasztottCimadatok
        {
            get { return (ObservableCollection<NemzetkoziCimekEntity>)GetValue(KivalasztottCimadatokProperty); }
            set { SetValue(KivalasztottCimadatokProperty, value); }
        }

        public NemzetkoziCimekEntity CimekEntity
        {
            get { return (NemzetkoziCimekEntity)GetValue(CimekEntityProperty); }
            set { SetValue(CimekEntityProperty, value); }
        }

        public NemzetkoziPartnerEntity PartnerEntity
        {
            get { return (NemzetkoziPartnerEntity)GetValue(PartnerEntityProperty); }
            set { SetValue(PartnerEntityProperty, value); }
        }

        public static void OnKivalasztottCimadatokPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
        }

        /// <summary>
        /// Turns a grid selection passed as ObservableCollection&lt;object&gt; into a typed
        /// collection. Any other value, including null, yields an empty selection, and an element
        /// of another type is stored as null.
        /// </summary>
        public void SetKivalasztottImportalandoCimadatok(object value)
        {
            ObservableCollection<NemzetkoziPartnerImportItem> oc = new ObservableCollection<NemzetkoziPartnerImportItem>();
            if (value != null && value is ObservableCollection<object>)
            {
                foreach (object o in value as ObservableCollection<object>)
                {
                    oc.Add(o as NemzetkoziPartnerImportItem);
                }
            }

            KivalasztottImportTetelek = oc;
        }

        /// <summary>
        /// Same conversion for the address grid. Passing null, as CimTorlesAnswerProcess does after
        /// a delete, clears the selection to an empty collection rather than to null.
        /// </summary>
        public void SetKivalasztottCimadatok(object value)
        {
            ObservableCollection<NemzetkoziCimekEntity> oc = new ObservableCollection<NemzetkoziCimekEntity>();
            if (value != null && value is ObservableCollection<object>)
            {
                foreach (object o in value as ObservableCollection<object>)
                {
                    oc.Add(o as NemzetkoziCimekEntity);
                }
            }

            KivalasztottCimadatok = oc;
        }

        public ucNemzetkoziPartnerAdatokViewModel PartnerAdatokDataContext
        {
            get { return (ucNemzetkoziPartnerAdatokViewModel)GetValue(PartnerAdatokDataContextProperty); }
            set { SetValue(PartnerAdatokDataContextProperty, value); }
        }

        public static void OnPartnerAdatokDataContextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
        }

        public ucNemzetkoziPartnerExpImpTileViewModel PartnerExpImpTileViewModelDataContext
        {
            get { return (ucNemzetkoziPartnerExpImpTileViewModel)GetValue(PartnerExpImpTileViewModelProperty); }
            set { SetValue(PartnerExpImpTileViewModelProperty, value); }
        }

        public static void OnPartnerExpImpTileViewModelPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
        }

        public bool ErvenyesPartnerEsCimadat
        {
            get { return (bool)GetValue(ErvenyesPartnerEsCimadatProperty); }
            set { SetValue(ErvenyesPartnerEsCimadatProperty, value); }
        }

        public static void OnErvenyesPartnerEsCimadatPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
        }

        public System.Windows.Data.CollectionViewSource ImportalandoPartnerTetelekCVS
        {
            get { return (System.Windows.Data.CollectionViewSource)GetValue(ImportalandoPartnerTetelekCVSProperty); }
            set { SetValue(ImportalandoPartnerTetelekCVSProperty, value); }
        }

        public ObservableCollection<NemzetkoziPartnerImportItem> KivalasztottImportTetelek
        {
            get { return (ObservableCollection<NemzetkoziPartnerImportItem>)GetValue(KivalasztottImportTetelekProperty); }
            set { SetValue(KivalasztottImportTetelekProperty, value); }
        }
        /// <summary>
        /// Plain auto-property that does not read or write the registered dependency property of
        /// the same name; the code writes the dependency property directly through SetValue.
        /// </summary>
        public string ImportalandoPartnerTetelekFejlec { get; set; }

        public System.Windows.Visibility ImportalandoPartnerTetelekMentesVisibility
        {
            get { return (System.Windows.Visibility)GetValue(ImportalandoPartnerTetelekMentesVisibilityProperty); }
            set { SetValue(ImportalandoPartnerTetelekMentesVisibilityProperty, value); }
        }

        public System.Windows.Visibility ImportalandoPartnerTetelekMegsemVisibility
        {
            get { return (System.Windows.Visibility)GetValue(ImportalandoPartnerTetelekMegsemVisibilityProperty); }
            set { SetValue(ImportalandoPartnerTetelekMegsemVisibilityProperty, value); }
        }

        public int PartnerImportProgressBarValue
        {
            get { return (int)GetValue(PartnerImportProgressBarValueProperty); }
            set { SetValue(PartnerImportProgressBarValueProperty, value); }
        }

        /// <summary>
        /// Sets any dependency property by key; its signature matches UpdateProgressBarDelegate, so
        /// it can be passed where such a delegate is expected.
        /// </summary>
        public void SetPartnerImportProgressBarValue(DependencyProperty dp, object value)
        {
            SetValue(dp, value);
        }

        public int PartnerImportProgressBarMaxValue
        {
            get { return (int)GetValue(PartnerImportProgressBarMaxValueProperty); }
            set { SetValue(PartnerImportProgressBarMaxValueProperty, value); }
        }

        public bool Homokora
        {
            get { return (bool)GetValue(HomokoraProperty); }
            set { SetValue(HomokoraProperty, value); }
        }

        public string ProgressHeader
        {
            get { return (string)GetValue(ProgressHeaderProperty); }
            set { SetValue(ProgressHeaderProperty, value); }
        }

        public bool RefreshEnabled
        {
            get { return (bool)GetValue(RefreshEnabledProperty); }
            set { SetValue(RefreshEnabledProperty, value); }
        }

        #endregion

        /// <summary>
        /// Sets up the data manager, the event wiring, the lock and the initial UI values.
        /// </summary>
        public ucNemzetkoziPartnerekViewModel()
        {
            PartnerAdatokManager = new NemzetkoziPartnerAdatokManager(true);
            // Each command only raises its public event; subscribing the private handlers here is
            // what makes the commands do anything, and outside code can subscribe to the same
            // events as well.
            UjPartnerSelected += UjPartnerSelectedEventHandler;
            UgyfeladatTorlesSelected += UgyfeladatTorlesSelectedEventHandler;
            UjCimSelected += UjCimSelectedEventHandler;
            ModositasSelected += ModositasSelectedEventHandler;
            CimTorlesSelected += CimTorlesSelectedEventHandler;
            ExportImportSelected += ExportImportSelectedEventHandler;
            MegsemSelected += MegsemSelectedEventHandler;
            MentesSelected += MentesSelectedEventHandler;

            // Must be created before AktualisAllapot is assigned below, because that setter calls
            // _partnerLock.isLocked().
            _partnerLock = LockManager.createNemzetkoziPartnerImportLock();

            PartnerImportMentesSelected += PartnerImportMentesSelectedEventHandler;
            ImportMegsemSelected += ImportMegsemSelectedEventHandler;
            PartnerImportPartnerModositasSelected += PartnerImportPartnerModositasSelectedEventHandler;
            PartnerImportPartnerTorlesSelected += PartnerImportPartnerTorlesSelectedEventHandler;

            ImportalandoPartnerTetelekMegsemVisibility = Visibility.Visible;
            // Written through SetValue because the CLR property of that name is a separate
            // auto-property.
            SetValue(ImportalandoPartnerTetelekFejlecProperty, Lokalizacio.Instance.GetUIString("PARTNERIMPORTTITLE"));
            AktualisAllapot = Allapot.Bongeszes;
            // Subscribes to tile changes in the main window so the address list reloads when the
            // partner tile is maximized.
            App.Current.TileStateChanged += MainWindowTileStateChangedEventHandler;
            Homokora = false;
            ProgressHeader = "";
        }

        #region Commands and Command handlers

        /// <summary>
        /// Every command below follows one pattern: a RelayCommand created on first access and
        /// cached in a field, whose execute method raises the matching event through a protected
        /// On… method that checks for subscribers.
        /// </summary>
        public RelayCommand PartnerImportMentesCommand
        {
            get { return _PartnerImportMentesCommand ?? (_PartnerImportMentesCommand = new RelayCommand(PartnerImportMentesExecute)); }
        }
        RelayCommand _PartnerImportMentesCommand = null;
        private void PartnerImportMentesExecute()
        {
            OnPartnerImportMentesSelected();
        }
        public event EventHandler PartnerImportMentesSelected;
        protected void OnPartnerImportMentesSelected()
        {
            if (PartnerImportMentesSelected != null)
            {
                PartnerImportMentesSelected(this, EventArgs.Empty);
            }
        }

        public RelayCommand PartnerImportPartnerTorlesCommand
        {
            get { return _PartnerImportPartnerTorlesCommand ?? (_PartnerImportPartnerTorlesCommand = new RelayCommand(PartnerImportPartnerTorlesExecute)); }
        }
        RelayCommand _PartnerImportPartnerTorlesCommand = null;
        private void PartnerImportPartnerTorlesExecute()
        {
            OnPartnerImportPartnerTorlesSelected();
        }
        public event EventHandler PartnerImportPartnerTorlesSelected;
        protected void OnPartnerImportPartnerTorlesSelected()
        {
            if (PartnerImportPartnerTorlesSelected != null)
            {
                PartnerImportPartnerTorlesSelected(this, EventArgs.Empty);
            }
        }

        public RelayCommand PartnerImportPartnerModositasCommand
        {
            get { return _PartnerImportPartnerModositasCommand ?? (_PartnerImportPartnerModositasCommand = new RelayCommand(PartnerImportPartnerModositasExecute)); }
        }
        RelayCommand _PartnerImportPartnerModositasCommand = null;
        private void PartnerImportPartnerModositasExecute()
        {
            OnPartnerImportPartnerModositasSelected();
        }
        public event EventHandler PartnerImportPartnerModositasSelected;
        protected void OnPartnerImportPartnerModositasSelected()
        {
            if (PartnerImportPartnerModositasSelected != null)
            {
                PartnerImportPartnerModositasSelected(this, EventArgs.Empty);
            }
        }

        #region ImportMegsemCommand
        public RelayCommand ImportMegsemCommand
        {
            get { return _ImportMegsemCommand ?? (_ImportMegsemCommand = new RelayCommand(ImportMegsemExecute)); }
        }
        RelayCommand _ImportMegsemCommand = null;
        private void ImportMegsemExecute()
        {
            OnImportMegsemSelected();
        }
        public event EventHandler ImportMegsemSelected;
        protected void OnImportMegsemSelected()
        {
            if (ImportMegsemSelected != null)
            {
                ImportMegsemSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region PartnerTorzsVezerlo
        public RelayCommand UjPartnerCommand
        {
            get { return _UjPartnerCommand ?? (_UjPartnerCommand = new RelayCommand(UjPartnerExecute)); }
        }
        RelayCommand _UjPartnerCommand = null;

        public RelayCommand UgyfeladatTorlesCommand
        {
            get { return _UgyfeladatTorlesCommand ?? (_UgyfeladatTorlesCommand = new RelayCommand(UgyfeladatTorlesExecute)); }
        }
        RelayCommand _UgyfeladatTorlesCommand = null;
        private void UjPartnerExecute()
        {
            OnUjPartnerSelected();
        }

        private void UgyfeladatTorlesExecute()
        {
            OnUgyfeladatTorlesSelected();
        }

        public event EventHandler UjPartnerSelected;
        protected void OnUjPartnerSelected()
        {
            if (UjPartnerSelected != null)
            {
                UjPartnerSelected(this, EventArgs.Empty);
            }
        }

        public event EventHandler UgyfeladatTorlesSelected;
        protected void OnUgyfeladatTorlesSelected()
        {
            if (UgyfeladatTorlesSelected != null)
            {
                UgyfeladatTorlesSelected(this, EventArgs.Empty);
            }
        }

        public RelayCommand UjCimCommand
        {
            get { return _UjCimCommand ?? (_UjCimCommand = new RelayCommand(UjCimExecute)); }
        }
        RelayCommand _UjCimCommand = null;
        private void UjCimExecute()
        {
            OnUjCimSelected();
        }
        public event EventHandler UjCimSelected;
        protected void OnUjCimSelected()
        {
            if (UjCimSelected != null)
            {
                UjCimSelected(this, EventArgs.Empty);
            }
        }

        public RelayCommand ModositasCommand
        {
            get { return _ModositasCommand ?? (_ModositasCommand = new RelayCommand(ModositasExecute)); }
        }
        RelayCommand _ModositasCommand = null;
        private void ModositasExecute()
        {
            OnModositasSelected();
        }
        public event EventHandler ModositasSelected;
        protected void OnModositasSelected()
        {
            if (ModositasSelected != null)
            {
                ModositasSelected(this, EventArgs.Empty);
            }
        }

        public RelayCommand ExportImportCommand
        {
            get { return _ExportImportCommand ?? (_ExportImportCommand = new RelayCommand(ExportImportExecute)); }
        }
        RelayCommand _ExportImportCommand = null;
        private void ExportImportExecute()
        {
            OnExportImportSelected();
        }
        public event EventHandler ExportImportSelected;
        protected void OnExportImportSelected()
        {
            if (ExportImportSelected != null)
            {
                ExportImportSelected(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Unlike the other commands, nothing in this class subscribes to Vissza, so executing it
        /// only notifies outside subscribers.
        /// </summary>
        public RelayCommand VisszaCommand
        {
            get { return _VisszaCommand ?? (_VisszaCommand = new RelayCommand(VisszaExecute)); }
        }
        RelayCommand _VisszaCommand = null;
        public event EventHandler Vissza;
        private void VisszaExecute()
        {
            if (Vissza != null)
            {
                Vissza(this, EventArgs.Empty);
            }
        }

        #region CimTorlesCommand
        public RelayCommand CimTorlesCommand
        {
            get { return _CimTorlesCommand ?? (_CimTorlesCommand = new RelayCommand(CimTorlesExecute)); }
        }
        RelayCommand _CimTorlesCommand = null;
        private void CimTorlesExecute()
        {
            OnCimTorlesSelected();
        }
        public event EventHandler CimTorlesSelected;
        protected void OnCimTorlesSelected()
        {
            if (CimTorlesSelected != null)
            {
                CimTorlesSelected(this, EventArgs.Empty);
            }
        }

        #endregion


        #region MegsemCommand
        public RelayCommand MegsemCommand
        {
            get { return _MegsemCommand ?? (_MegsemCommand = new RelayCommand(MegsemExecute)); }
        }
        RelayCommand _MegsemCommand = null;
        private void MegsemExecute()
        {
            OnMegsemSelected();
        }
        public event EventHandler MegsemSelected;
        protected void OnMegsemSelected()
        {
            if (MegsemSelected != null)
            {
                MegsemSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        #region MentesCommand
        public RelayCommand MentesCommand
        {
            get { return _MentesCommand ?? (_MentesCommand = new RelayCommand(MentesExecute, MentesCanExecute)); }
        }
        RelayCommand _MentesCommand = null;

        /// <summary>
        /// Save is enabled only when the detail view model, its partner, validator and address all
        /// exist, neither the partner nor the address reports an error, and a full validation run
        /// passes. Missing any object gives false.
        /// </summary>
        private bool MentesCanExecute()
        {
            bool result = false;
            if (PartnerAdatokDataContext != null && PartnerAdatokDataContext.PartnerVM != null &&
                PartnerAdatokDataContext.PartnerVM.Validator != null &&
                PartnerAdatokDataContext.PartnerVM.Cimadat != null)
            {
                bool partnerUrap = PartnerAdatokDataContext.PartnerVM.HasAnyError();
                bool cimUrap = PartnerAdatokDataContext.PartnerVM.Cimadat.HasAnyError();
                result = !partnerUrap;
                result &= !cimUrap;
                // ValidateAll is called on every CanExecute query, after the two cheaper
                // HasAnyError checks.
                result &= PartnerAdatokDataContext.PartnerVM.Validator.ValidateAll().IsValid;
            }
            return result;
        }
        private void MentesExecute()
        {
            OnMentesSelected();
        }
        public event EventHandler MentesSelected;
        protected void OnMentesSelected()
        {
            if (MentesSelected != null)
            {
                MentesSelected(this, EventArgs.Empty);
            }
        }
        #endregion

        /// <summary>
        /// Creating the command also starts a 30-second DispatcherTimer that updates
        /// RefreshEnabled; the timer runs on the UI dispatcher, so the tick can set the dependency
        /// property directly.
        /// </summary>
        public RelayCommand RefreshCommand
        {
            get
            {
                if (refreshCommand == null)
                {
                    refreshCommand = new RelayCommand(Refresh, () => true);
                    refreshTimer = new DispatcherTimer();
                    refreshTimer.Interval = new TimeSpan(0, 0, 30);
                    // The first value is computed at once, so the flag is correct before the first
                    // 30-second tick.
                    RefreshEnabled = shallRefresh();
                    refreshTimer.Tick += delegate(object o, EventArgs a)
                    {
                        RefreshEnabled = shallRefresh();
                    };
                    refreshTimer.Start();
                }

                return refreshCommand;
            }
        }
        /// <summary>
        /// Refresh is offered only when SessionManager reports another logged-in user in the same
        /// company.
        /// </summary>
        private bool shallRefresh()
        {
            return SessionManager.Instance.VanMasEbbeACegbeBejelentkezettFelhasznalo();
        }
        RelayCommand refreshCommand = null;
        DispatcherTimer refreshTimer = null;

        /// <summary>
        /// Reloads the address list asynchronously, keeping the first selected row selected.
        /// </summary>
        private void Refresh()
        {
            ReloadCimadatok();
        }

        #endregion

        #endregion

        #region Event Handlers
        /// <summary>
        /// Reloads only when the partner tile is maximized while browsing, so an edit or import in
        /// progress is never overwritten.
        /// </summary>
        private void MainWindowTileStateChangedEventHandler(RadTileViewItem RadTileViewItem)
        {
            if (RadTileViewItem.Name == "tilePartnerTorzs" && RadTileViewItem.TileState == TileViewItemState.Maximized && AktualisAllapot == Allapot.Bongeszes)
            {
                // A new manager is created before reading, and later operations use this new
                // instance.
                PartnerAdatokManager = new NemzetkoziPartnerAdatokManager(true);
                Cimadatok = PartnerAdatokManager.Cimadatok(false);
            }
        }

        /// <summary>
        /// Opens the detail panel for a new partner. If the lock cannot be taken, nothing changes.
        /// </summary>
        private void UjPartnerSelectedEventHandler(object sender, EventArgs e)
        {
            if (!App.Current.TryAquireLock(_partnerLock)) return;

            // No partner and no address are passed, so the detail view model starts empty in
            // UjPartnerRogzites mode.
            ucNemzetkoziPartnerAdatokViewModel dc = new ucNemzetkoziPartnerAdatokViewModel(CimadatTipus.NemMeghatarozott, ucNemzetkoziPartnerAdatokViewModel.Uzemmod.UjPartnerRogzites, null, null, true, true, false);
            // The view rebuilds its control for the new view model first; only then is the
            // dependency property switched to it.
            if (ReloadPartnerAdatokControl != null)
            {
                ReloadPartnerAdatokControl(dc);
            }
            PartnerAdatokDataContext = dc;
            // Every detail view model gets this subscription, so PartnerEntity and CimekEntity
            // follow the user's edits and MentesSelectedEventHandler can save them.
            PartnerAdatokDataContext.PartnerChanged += new ucNemzetkoziPartnerAdatokViewModel.PartnerChangedEventHandler(PartnerAdatokView_OnPartnerChanged);
            // The state is set last, after the detail context is ready, because bindings on the
            // state switch the visible panel.
            AktualisAllapot = Allapot.UjPartnerRogzites;
        }

        /// <summary>
        /// Deletes all Ugyfeladat data after a yes/no confirmation, then reloads and returns to
        /// browsing.
        /// </summary>
        private void UgyfeladatTorlesSelectedEventHandler(object sender, EventArgs e)
        {
            bool userChoice = false;
            DialogParameters dp = new DialogParameters
            {
                Header = Lokalizacio.Instance.GetUIString("KERDES"),
                Content = Lokalizacio.Instance.GetUIString("UGYFELADAT_TORLES_MEGEROSITES"),
                OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM")
            };
            // The Closed handler stores the answer in userChoice; a dialog closed without a result
            // counts as No.
            dp.Closed += (o, a) => userChoice = (a.DialogResult.HasValue && a.DialogResult.Value);

            MainWindow.Confirm(dp);

            // On No, nothing is deleted and the state stays as it was.
            if (!userChoice) return;

            PartnerAdatokManager.DeleteAllUgyfeladat();
            Cimadatok = PartnerAdatokManager.Cimadatok(true);
            // Setting Bongeszes also releases the lock if another action left it held.
            AktualisAllapot = Allapot.Bongeszes;
        }

        /// <summary>
        /// Opens the detail panel to add an address to the partner of the first selected address.
        /// </summary>
        private void UjCimSelectedEventHandler(object sender, EventArgs e)
        {
            // Reloads the list and stops if any selected address no longer exists, for example
            // because it was deleted elsewhere.
            if (!KivalasztottTetelekLeteznekMeg()) return;

            if (!App.Current.TryAquireLock(_partnerLock)) return;

            // Requires at least one selected address; its Partner is passed with no address, so
            // only a new address is entered.
            ucNemzetkoziPartnerAdatokViewModel dc = new ucNemzetkoziPartnerAdatokViewModel(CimadatTipus.NemMeghatarozott, ucNemzetkoziPartnerAdatokViewModel.Uzemmod.UjCimRogzites, KivalasztottCimadatok[0].Partner, null, true, true, false);
            if (ReloadPartnerAdatokControl != null)
            {
                ReloadPartnerAdatokControl(dc);
            }
            PartnerAdatokDataContext = dc;
            PartnerAdatokDataContext.PartnerChanged += new ucNemzetkoziPartnerAdatokViewModel.PartnerChangedEventHandler(PartnerAdatokView_OnPartnerChanged);
            AktualisAllapot = Allapot.UjCimadatRogzites;
        }

        /// <summary>
        /// Opens the detail panel to edit the first selected address together with its partner,
        /// after the same existence check and lock as the other edits.
        /// </summary>
        private void ModositasSelectedEventHandler(object sender, EventArgs e)
        {
            if (!KivalasztottTetelekLeteznekMeg()) return;

            if (!App.Current.TryAquireLock(_partnerLock)) return;

            ucNemzetkoziPartnerAdatokViewModel dc = new ucNemzetkoziPartnerAdatokViewModel(CimadatTipus.NemMeghatarozott, ucNemzetkoziPartnerAdatokViewModel.Uzemmod.Modositas, KivalasztottCimadatok[0].Partner, KivalasztottCimadatok[0], true, true, false);
            if (ReloadPartnerAdatokControl != null)
            {
                ReloadPartnerAdatokControl(dc);
            }
            PartnerAdatokDataContext = dc;
            PartnerAdatokDataContext.PartnerChanged += new ucNemzetkoziPartnerAdatokViewModel.PartnerChangedEventHandler(PartnerAdatokView_OnPartnerChanged);
            AktualisAllapot = Allapot.Modositas;
        }

        /// <summary>
        /// Takes the lock and asks for confirmation; the delete itself runs in
        /// CimTorlesAnswerProcess when the dialog closes.
        /// </summary>
        private void CimTorlesSelectedEventHandler(object sender, EventArgs e)
        {
            if (!App.Current.TryAquireLock(_partnerLock)) return;

            // CimadatTorles is not Bongeszes, so the lock stays held while the dialog is open.
            AktualisAllapot = Allapot.CimadatTorles;

            DialogParameters dp = new DialogParameters
            {
                Content = Lokalizacio.Instance.GetUIString("BiztosanTorliACimet"),
                CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                Header = Lokalizacio.Instance.GetUIString("KERDES")
            };

            App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Confirm, this.CimTorlesAnswerProcess);
        }

        /// <summary>
        /// Opens the export/import tile under the lock; the lock is released when the tile goes
        /// back, or kept when it starts an import.
        /// </summary>
        private void ExportImportSelectedEventHandler(object sender, EventArgs e)
        {
            if (!App.Current.TryAquireLock(_partnerLock)) return;

            PartnerExpImpTileViewModelDataContext = new ucNemzetkoziPartnerExpImpTileViewModel();

            // Going back from the tile releases the lock and returns to browsing.
            PartnerExpImpTileViewModelDataContext.Visszalepes += PartnerExpImpDataContext_OnVisszalepes;

            // Raised once the user has chosen a file and its options; this starts the import
            // check.
            PartnerExpImpTileViewModelDataContext.ImportalasParameterekOsszeallitasaMegtortent += PartnerExpImpTileViewModelDataContext_ImportalasParameterekOsszeallitasaMegtortent_EventHandler;
            AktualisAllapot = Allapot.ExportImport;
        }

        /// <summary>
        /// Dialog callback for address deletion. Each path ends in Bongeszes, which releases the
        /// lock.
        /// </summary>
        public void CimTorlesAnswerProcess(WindowClosedEventArgs result)
        {
            // The selection is checked again, because the addresses may have been deleted while
            // the dialog was open.
            if (!KivalasztottTetelekLeteznekMeg())
            {
                AktualisAllapot = Allapot.Bongeszes;
                return;
            }

            // Only an explicit Yes deletes; No, or closing the dialog, just leaves the mode.
            if (result.DialogResult == true)
            {
                PartnerAdatokManager.DeleteCimekEntities(KivalasztottCimadatok.ToList());

                Cimadatok = PartnerAdatokManager.Cimadatok(true);
                // Clears the selection so no deleted row stays selected.
                SetKivalasztottCimadatok(null);
            }
            AktualisAllapot = Allapot.Bongeszes;
        }

        /// <summary>
        /// Reloads Cimadatok from the manager and returns false, after showing an alert, if any
        /// selected address Id is no longer found by GetCim. Expects KivalasztottCimadatok to be
        /// set.
        /// </summary>
        private bool KivalasztottTetelekLeteznekMeg()
        {
            Cimadatok = PartnerAdatokManager.Cimadatok(true);

            // Looks each selected row up by Id in the data store; one missing row is enough to
            // fail.
            if (KivalasztottCimadatok.FirstOrDefault(kc => PartnerAdatokManager.GetCim(kc.Id) == null) != null)
            {
                DialogParameters dp = new DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("BiztosanTorliACimet"),
                    CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                    OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                    Header = Lokalizacio.Instance.GetUIString("KERDES")
                };
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, (s) => { });
                return false;
            }
            return true;
        }

        /// <summary>
        /// Cancel from editing an import row returns to the import grid; cancel from anywhere else
        /// returns to browsing.
        /// </summary>
        private void MegsemSelectedEventHandler(object sender, EventArgs e)
        {
            if (AktualisAllapot == Allapot.PartnerImportPartnerAdatModositas)
            {
                AktualisAllapot = Allapot.ImportalandoPartnerekBongeszese;
            }
            else
            {
                AktualisAllapot = Allapot.Bongeszes;
            }
            // The lock is also released here for the import-row case, whose target state is not
            // Bongeszes and so does not release it through the setter.
            if (_partnerLock.isLocked())
            {
                _partnerLock.release();
            }
        }

        /// <summary>
        /// Asks before removing the selected rows from the pending import;
        /// ImportalasCimTorlesAnswerProcess does the removal.
        /// </summary>
        private void PartnerImportPartnerTorlesSelectedEventHandler(object sender, EventArgs e)
        {
            DialogParameters dp = new DialogParameters
            {
                Content = Lokalizacio.Instance.GetUIString("BiztosanTorliABeimportalandoCimet"),
                CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN")
            };
            App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Confirm, this.ImportalasCimTorlesAnswerProcess);
        }

        /// <summary>
        /// Saves the checked import. If any row is faulty, the user must confirm first, and only
        /// the rows without errors are saved.
        /// </summary>
        private void PartnerImportMentesSelectedEventHandler(object sender, EventArgs e)
        {
            if (ImportalandoPartnerTetelek != null)
            {
                // The Yes path saves through ImportalasMentesHibasakIsVoltakAnswerProcess from
                // inside the dialog callback.
                if (ImportalandoPartnerTetelek.Any(t => t.Hibas == true))
                {
                    bool userChoice = false;
                    DialogParameters dp = new DialogParameters
                    {
                        Content = Lokalizacio.Instance.GetUIString("ImportbanVanHibaEnnekEllenereMentsunk"),
                        CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                        OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN")
                    };
                    // The callback records the answer and starts the save itself when the answer
                    // is Yes.
                    App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Confirm, (a) =>
                    {
                        userChoice = (a.DialogResult.HasValue && a.DialogResult.Value);
                        if (userChoice) ImportalasMentesHibasakIsVoltakAnswerProcess(a);

                    });
                    if (!userChoice) return;

                    AktualisAllapot = Allapot.Bongeszes;
                    return;
                }
            }

            // Reached when there are no rows or no faulty rows, and then the save starts without
            // asking.
            ImportaltAdatokMentese();
        }

        /// <summary>
        /// Starts the save only for an explicit Yes.
        /// </summary>
        public void ImportalasMentesHibasakIsVoltakAnswerProcess(WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
            {
                ImportaltAdatokMentese();
            }
        }

        /// <summary>
        /// Copies every row without errors into POCOs and saves them on a BackgroundWorker. Expects
        /// ImportalandoPartnerTetelek to be non-null.
        /// </summary>
        private void ImportaltAdatokMentese()
        {
            _importBgPartnerTetelek = new List<NemzetkoziPartnerImportItemPOCO>();
            // Faulty rows are left out here, so they are never written even when the user agreed
            // to save.
            foreach (NemzetkoziPartnerImportItem t in ImportalandoPartnerTetelek)
            {
                if (!t.Hibas)
                {
                    _importBgPartnerTetelek.Add(t.GetPOCO());
                }
            }

            // The busy indicator is turned on before the worker starts and turned off in its
            // completion handler.
            Homokora = true;
            ProgressHeader = "Mentés folyamatban...";
            // A new worker is created for each run, so handlers from the earlier check pass are
            // not attached to it.
            ImportalandoPartnerekEllenorzeseWorker = new System.ComponentModel.BackgroundWorker();
            ImportalandoPartnerekEllenorzeseWorker.DoWork += ImportalandoPartnerekMentese_DoWork;
            ImportalandoPartnerekEllenorzeseWorker.RunWorkerCompleted += ImportalandoPartnerekMentese_Completed;
            ImportalandoPartnerekEllenorzeseWorker.RunWorkerAsync();
        }

        /// <summary>
        /// Runs on a worker thread and only touches the POCO list and the manager; with an empty
        /// list nothing is written.
        /// </summary>
        private void ImportalandoPartnerekMentese_DoWork(object sender, DoWorkEventArgs e)
        {
            if (_importBgPartnerTetelek != null && _importBgPartnerTetelek.Count > 0)
            {
                PartnerAdatokManager.ImportPartnerekEsCimek(_importBgPartnerTetelek);
            }
        }

        /// <summary>
        /// Runs on the UI thread after the save. On both success and failure it reloads the address
        /// list, returns to browsing and clears all import data.
        /// </summary>
        private void ImportalandoPartnerekMentese_Completed(Object sender, RunWorkerCompletedEventArgs e)
        {
            // An exception from ImportPartnerekEsCimek arrives here as e.Error, and its message is
            // shown in an alert.
            if (e.Error != null)
            {
                DialogParameters dp = new DialogParameters
                {
                    Content = e.Error.Message,
                    Header = Lokalizacio.Instance.GetUIString("ERROR")
                };
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, (s) => { });
            }
            _importBgPartnerTetelek = null;
            Cimadatok = PartnerAdatokManager.Cimadatok(true);
            AktualisAllapot = Allapot.Bongeszes;
            Homokora = false;
            // Clearing also releases the lock and resets the import grid for the next import.
            ImportMemoryClean();
        }

        /// <summary>
        /// Resets every piece of import state: the logic layer's pending batch, the lock, both row
        /// lists, the counter, the grid header, the collection view and the error label.
        /// </summary>
        private void ImportMemoryClean()
        {
            Logic.PartnerEllenorzes.ImportalandoPartnerekClear();
            if (_partnerLock.isLocked())
            {
                _partnerLock.release();
            }
            // ImportalandoPartnerTetelek must be null for the next check pass to load a file
            // instead of re-checking old rows.
            ImportalandoPartnerTetelek = null;
            _importBgPartnerTetelek = null;
            _importBgEllenorzottDarab = 0;
            SetValue(ImportalandoPartnerTetelekFejlecProperty, Lokalizacio.Instance.GetUIString("PARTNERIMPORTTITLE"));
            ImportalandoPartnerTetelekCVS = null;
            SetValue(HibaLabelTextProperty, string.Empty);
        }

        /// <summary>
        /// Removes the selected rows from the pending import, re-checks the remaining faulty rows
        /// and returns to the import grid.
        /// </summary>
        public void ImportalasCimTorlesAnswerProcess(WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
            {
                // Töröl az importfájlból, majd újra ellenőrzi a többieket
                App.Current.IsBusy = true;
                App.Current.IsBusyText = Lokalizacio.Instance.GetUIString("Torles");
                // An empty delegate at Background priority makes the dispatcher process the
                // waiting higher-priority work, so the busy indicator can show before the removal
                // runs.
                App.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, new Action(delegate { }));

                // The logic layer is told which rows were deleted; the helper reports TOROLVE for
                // their Sorszam and NEM_MODOSULT for all others.
                Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.ImportValtozasokAtvezetese(
                    new ImportPartnerValtozasAtvezeto(null, KivalasztottImportTetelek)
                    );

                // Builds a new collection without the selected rows, compared by reference, and
                // rebinds the view to it.
                ImportalandoPartnerTetelek = new ObservableCollection<NemzetkoziPartnerImportItem>(
                    ImportalandoPartnerTetelek.Where(p => !KivalasztottImportTetelek.Contains(p))
                    );
                ImportalandoPartnerTetelekCVS.Source = ImportalandoPartnerTetelek;
                // Only rows that were faulty before are checked again, since their errors may
                // depend on the rows just removed.
                ImportTetelekUjraellenorzese(ImportalandoPartnerTetelek.Where(p => p.Hibas));
                AktualisAllapot = Allapot.ImportalandoPartnerekBongeszese;
                refreshImportHibasTetelekSzama();

                // The refresh is needed because the re-check changed error flags on existing rows
                // in place.
                ImportalandoPartnerTetelekCVS.View.Refresh();
                App.Current.IsBusy = false;
                App.Current.IsBusyText = Lokalizacio.Instance.GetUIString("BETOLTES");
                // Scrolls to and selects the first row that is still faulty, if there is one.
                PozicionaljAzElsoHibasra();
            }
        }

        /// <summary>
        /// Passed to the logic layer to apply grid changes to its copy of the import. Rows are
        /// matched by Sorszam: a row in the modified set has its partner fields copied over, and a
        /// row in the deleted set is reported as removed.
        /// </summary>
        class ImportPartnerValtozasAtvezeto : Cimiratkitolto.Logic.Nemzetkozi.ImportalandoTetelModositas
        {
            private readonly Dictionary<int, NemzetkoziPartnerImportItem> _modosultPartnerek;
            private readonly Dictionary<int, NemzetkoziPartnerImportItem> _toroltPartnerek;

            /// <summary>
            /// Either list may be null. Dictionary.Add throws if two items in one list share a
            /// Sorszam.
            /// </summary>
            public ImportPartnerValtozasAtvezeto(IEnumerable<NemzetkoziPartnerImportItem> modosultPartnerek, IEnumerable<NemzetkoziPartnerImportItem> toroltPartnerek)
            {
                _modosultPartnerek = new Dictionary<int, NemzetkoziPartnerImportItem>();
                _toroltPartnerek = new Dictionary<int, NemzetkoziPartnerImportItem>();
                if (modosultPartnerek != null)
                {
                    foreach (NemzetkoziPartnerImportItem p in modosultPartnerek)
                    {
                        _modosultPartnerek.Add(p.Sorszam, p);
                    }
                }

                if (toroltPartnerek != null)
                {
                    foreach (NemzetkoziPartnerImportItem p in toroltPartnerek)
                    {
                        _toroltPartnerek.Add(p.Sorszam, p);
                    }
                }
            }

            /// <summary>
            /// The modified set is checked first, so a Sorszam in both sets counts as modified; an
            /// unknown Sorszam returns NEM_MODOSULT.
            /// </summary>
            public Logic.Nemzetkozi.ImportalandoTetelModositasValtozas ValtozasokAtvezetese(NemzetkoziPartnerEntity eredetiNemzetkoziPartner)
            {
                if (_modosultPartnerek.ContainsKey(eredetiNemzetkoziPartner.Sorszam))
                {
                    Atvezet(_modosultPartnerek[eredetiNemzetkoziPartner.Sorszam], eredetiNemzetkoziPartner);
                    return Logic.Nemzetkozi.ImportalandoTetelModositasValtozas.MODOSULT;
                }
                else if (_toroltPartnerek.ContainsKey(eredetiNemzetkoziPartner.Sorszam))
                {
                    return Logic.Nemzetkozi.ImportalandoTetelModositasValtozas.TOROLVE;
                }
                return Logic.Nemzetkozi.ImportalandoTetelModositasValtozas.NEM_MODOSULT;
            }

            /// <summary>
            /// Copies only the partner-level fields onto the logic layer's entity; address fields
            /// are not copied here.
            /// </summary>
            private void Atvezet(NemzetkoziPartnerImportItem miAlapjan, NemzetkoziPartnerEntity modositando)
            {
                modositando.Email = miAlapjan.Email;
                modositando.Nev = miAlapjan.PartnerNev;
                modositando.SzervezetNev = miAlapjan.SzervezetNev;
                modositando.PartnerKod = miAlapjan.Partnerkod;
                modositando.Telefonszam = miAlapjan.Telefonszam;
                modositando.Fax = miAlapjan.Fax;
                modositando.Ugyfeladat1 = miAlapjan.Ugyfeladat1;
                modositando.Ugyfeladat2 = miAlapjan.Ugyfeladat2;
            }
        }

        /// <summary>
        /// Opens the detail panel on the first selected import row, built from that row's partner
        /// and address.
        /// </summary>
        private void PartnerImportPartnerModositasSelectedEventHandler(object sender, EventArgs e)
        {
            ucNemzetkoziPartnerAdatokViewModel dc = new ucNemzetkoziPartnerAdatokViewModel(CimadatTipus.NemMeghatarozott,
                ucNemzetkoziPartnerAdatokViewModel.Uzemmod.ImportPartnerModositas, KivalasztottImportTetelek[0].Partner(), KivalasztottImportTetelek[0].Cimadat(), true, true, false);
            if (ReloadPartnerAdatokControl != null)
            {
                ReloadPartnerAdatokControl(dc);
            }
            PartnerAdatokDataContext = dc;
            PartnerAdatokDataContext.PartnerChanged += new ucNemzetkoziPartnerAdatokViewModel.PartnerChangedEventHandler(PartnerAdatokView_OnPartnerChanged);
            AktualisAllapot = Allapot.PartnerImportPartnerAdatModositas;
            // The event is raised only after the handler has been subscribed, so PartnerEntity and
            // CimekEntity are filled before the user edits anything.
            PartnerAdatokDataContext.RaiseEvent_PartnerChanged();
        }

        /// <summary>
        /// Drops the pending import: returns to browsing, which releases the lock, and clears all
        /// import data.
        /// </summary>
        private void ImportMegsemSelectedEventHandler(object sender, EventArgs e)
        {
            AktualisAllapot = Allapot.Bongeszes;
            ImportMemoryClean();
        }

        /// <summary>
        /// Applies the edits from the detail panel to the first selected import row. Each changed
        /// partner field is also copied to every other row that held the same partner data before
        /// the edit, so one partner spread over several rows stays consistent.
        /// </summary>
        private void ImportalandoPartnerAdatModositasa()
        {
            HashSet<NemzetkoziPartnerImportItem> modositottSorok = new HashSet<NemzetkoziPartnerImportItem>();
            // A snapshot taken before any edit; rows are matched against it, and it is updated
            // after each field so later fields match the rows already changed.
            NemzetkoziPartnerImportItem eredetiPartner = KivalasztottImportTetelek[0].GetCopy();

            /// NEV
            KivalasztottImportTetelek[0].PartnerNev = PartnerEntity.Nev;
            // Example: rows 3 and 7 both hold name X with the same email, phone and other fields;
            // renaming row 3 to Y makes row 7 match the snapshot, so it becomes Y too. The
            // snapshot then holds Y for the next field.
            if (KivalasztottImportTetelek[0].PartnerNev != eredetiPartner.PartnerNev)
            {
                foreach (NemzetkoziPartnerImportItem ip in ImportalandoPartnerTetelek)
                {
                    if (ip.PartnerNev == eredetiPartner.PartnerNev && ip.Email == eredetiPartner.Email && ip.Telefonszam == eredetiPartner.Telefonszam && ip.Fax == eredetiPartner.Fax && ip.SzervezetNev == eredetiPartner.SzervezetNev && ip.Ugyfeladat1 == eredetiPartner.Ugyfeladat1 && ip.Ugyfeladat2 == eredetiPartner.Ugyfeladat2)
                    {
                        ip.PartnerNev = KivalasztottImportTetelek[0].PartnerNev;
                        modositottSorok.Add(ip);
                    }
                }
                // Without this update, rows changed for the name would no longer match the
                // snapshot when the following fields are compared.
                eredetiPartner.PartnerNev = KivalasztottImportTetelek[0].PartnerNev;
            }

            /// SZERVEZETNEV
            KivalasztottImportTetelek[0].SzervezetNev = PartnerEntity.SzervezetNev;
            if (KivalasztottImportTetelek[0].SzervezetNev != eredetiPartner.SzervezetNev)
            {
                foreach (NemzetkoziPartnerImportItem ip in ImportalandoPartnerTetelek)
                {
                    if (ip.PartnerNev == eredetiPartner.PartnerNev && ip.Email == eredetiPartner.Email && ip.Telefonszam == eredetiPartner.Telefonszam && ip.Fax == eredetiPartner.Fax && ip.SzervezetNev == eredetiPartner.SzervezetNev && ip.Ugyfeladat1 == eredetiPartner.Ugyfeladat1 && ip.Ugyfeladat2 == eredetiPartner.Ugyfeladat2)
                    {
                        ip.SzervezetNev = KivalasztottImportTetelek[0].SzervezetNev;
                        modositottSorok.Add(ip);
                    }
                }
                eredetiPartner.SzervezetNev = KivalasztottImportTetelek[0].SzervezetNev;
            }

            /// EMAIL
            KivalasztottImportTetelek[0].Email = PartnerEntity.Email;
            if (KivalasztottImportTetelek[0].Email != eredetiPartner.Email)
            {
                foreach (NemzetkoziPartnerImportItem ip in ImportalandoPartnerTetelek)
                {
                    if (ip.PartnerNev == eredetiPartner.PartnerNev && ip.Email == eredetiPartner.Email && ip.Telefonszam == eredetiPartner.Telefonszam && ip.Fax == eredetiPartner.Fax && ip.SzervezetNev == eredetiPartner.SzervezetNev && ip.Ugyfeladat1 == eredetiPartner.Ugyfeladat1 && ip.Ugyfeladat2 == eredetiPartner.Ugyfeladat2)
                    {
                        ip.Email = KivalasztottImportTetelek[0].Email;
                        modositottSorok.Add(ip);
                    }
                }
                eredetiPartner.Email = KivalasztottImportTetelek[0].Email;
            }

            /// TELEFONSZAM
            KivalasztottImportTetelek[0].Telefonszam = PartnerEntity.Telefonszam;
            if (KivalasztottImportTetelek[0].Telefonszam != eredetiPartner.Telefonszam)
            {
                foreach (NemzetkoziPartnerImportItem ip in ImportalandoPartnerTetelek)
                {
                    if (ip.PartnerNev == eredetiPartner.PartnerNev && ip.Email == eredetiPartner.Email && ip.Telefonszam == eredetiPartner.Telefonszam && ip.Fax == eredetiPartner.Fax && ip.SzervezetNev == eredetiPartner.SzervezetNev && ip.Ugyfeladat1 == eredetiPartner.Ugyfeladat1 && ip.Ugyfeladat2 == eredetiPartner.Ugyfeladat2)
                    {
                        ip.Telefonszam = KivalasztottImportTetelek[0].Telefonszam;
                        modositottSorok.Add(ip);
                    }
                }
                eredetiPartner.Telefonszam = KivalasztottImportTetelek[0].Telefonszam;
            }

            /// FAX
            KivalasztottImportTetelek[0].Fax = PartnerEntity.Fax;
            if (KivalasztottImportTetelek[0].Fax != eredetiPartner.Fax)
            {
                foreach (NemzetkoziPartnerImportItem ip in ImportalandoPartnerTetelek)
                {
                    if (ip.PartnerNev == eredetiPartner.PartnerNev && ip.Email == eredetiPartner.Email && ip.Telefonszam == eredetiPartner.Telefonszam && ip.Fax == eredetiPartner.Fax && ip.SzervezetNev == eredetiPartner.SzervezetNev && ip.Ugyfeladat1 == eredetiPartner.Ugyfeladat1 && ip.Ugyfeladat2 == eredetiPartner.Ugyfeladat2)
                    {
                        ip.Fax = KivalasztottImportTetelek[0].Fax;
                        modositottSorok.Add(ip);
                    }
                }
                eredetiPartner.Fax = KivalasztottImportTetelek[0].Fax;
            }

            /// UGYFELADAT_1
            KivalasztottImportTetelek[0].Ugyfeladat1 = PartnerEntity.Ugyfeladat1;
            if (KivalasztottImportTetelek[0].Ugyfeladat1 != eredetiPartner.Ugyfeladat1)
            {
                foreach (NemzetkoziPartnerImportItem ip in ImportalandoPartnerTetelek)
                {
                    if (ip.PartnerNev == eredetiPartner.PartnerNev && ip.Email == eredetiPartner.Email && ip.Telefonszam == eredetiPartner.Telefonszam && ip.Fax == eredetiPartner.Fax && ip.SzervezetNev == eredetiPartner.SzervezetNev && ip.Ugyfeladat1 == eredetiPartner.Ugyfeladat1 && ip.Ugyfeladat2 == eredetiPartner.Ugyfeladat2)
                    {
                        ip.Ugyfeladat1 = KivalasztottImportTetelek[0].Ugyfeladat1;
                        modositottSorok.Add(ip);
                    }
                }
                eredetiPartner.Ugyfeladat1 = KivalasztottImportTetelek[0].Ugyfeladat1;
            }

            /// UGYFELADAT_2
            KivalasztottImportTetelek[0].Ugyfeladat2 = PartnerEntity.Ugyfeladat2;
            if (KivalasztottImportTetelek[0].Ugyfeladat2 != eredetiPartner.Ugyfeladat2)
            {
                foreach (NemzetkoziPartnerImportItem ip in ImportalandoPartnerTetelek)
                {
                    if (ip.PartnerNev == eredetiPartner.PartnerNev && ip.Email == eredetiPartner.Email && ip.Telefonszam == eredetiPartner.Telefonszam && ip.Ugyfeladat1 == eredetiPartner.Ugyfeladat1 && ip.Ugyfeladat2 == eredetiPartner.Ugyfeladat2)
                    {
                        ip.Ugyfeladat2 = KivalasztottImportTetelek[0].Ugyfeladat2;
                        modositottSorok.Add(ip);
                    }
                }
                eredetiPartner.Ugyfeladat2 = KivalasztottImportTetelek[0].Ugyfeladat2;
            }

            /// PARTNER_KOD
            KivalasztottImportTetelek[0].Partnerkod = PartnerEntity.PartnerKod;
            if (KivalasztottImportTetelek[0].Partnerkod != eredetiPartner.Partnerkod)
            {
                foreach (NemzetkoziPartnerImportItem ip in ImportalandoPartnerTetelek)
                {
                    if (ip.PartnerNev == eredetiPartner.PartnerNev && ip.Email == eredetiPartner.Email && ip.Telefonszam == eredetiPartner.Telefonszam && ip.Ugyfeladat1 == eredetiPartner.Ugyfeladat1 && ip.Ugyfeladat2 == eredetiPartner.Ugyfeladat2)
                    {
                        ip.Partnerkod = KivalasztottImportTetelek[0].Partnerkod;
                        modositottSorok.Add(ip);
                    }
                }
                eredetiPartner.Partnerkod = KivalasztottImportTetelek[0].Partnerkod;
            }

            // Address fields are taken from CimekEntity and apply only to the selected row, never
            // to the other rows of the same partner.
            KivalasztottImportTetelek[0].OrszagKod = CimekEntity.OrszagKod;
            KivalasztottImportTetelek[0].Iranyitoszam = CimekEntity.Irsz;
            KivalasztottImportTetelek[0].Telepules = CimekEntity.Telepules;
            KivalasztottImportTetelek[0].Cim = CimekEntity.Cim;
            KivalasztottImportTetelek[0].KezbesitesiMod = CimekEntity.KezbesitesiMod;
            KivalasztottImportTetelek[0].Megjegyzes = CimekEntity.Megjegyzes;
            // Added on its own, because after its first changed field the selected row no longer
            // matches the snapshot in the loops above.
            modositottSorok.Add(KivalasztottImportTetelek[0]);

            // The logic layer receives the same changes by Sorszam before the rows are checked
            // again.
            Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.ImportValtozasokAtvezetese(
                new ImportPartnerValtozasAtvezeto(modositottSorok, null)
                );

            // Rows that are still faulty are checked again as well, since errors on other rows may
            // depend on the values just changed.
            foreach (NemzetkoziPartnerImportItem t in ImportalandoPartnerTetelek)
            {
                if (t.Hibas)
                {
                    modositottSorok.Add(t);
                }
            }
            ImportTetelekUjraellenorzese(modositottSorok);

            refreshImportHibasTetelekSzama();
            ImportalandoPartnerTetelekCVS.View.Refresh();
            PozicionaljAzElsoHibasra();
        }

        /// <summary>
        /// Each row is converted to a POCO, checked, and gets its errors copied back, which updates
        /// the flags the grid shows.
        /// </summary>
        private void ImportTetelekUjraellenorzese(IEnumerable<NemzetkoziPartnerImportItem> tetelek)
        {
            foreach (NemzetkoziPartnerImportItem importItem in tetelek)
            {
                NemzetkoziPartnerImportItemPOCO importItemPoco = importItem.GetPOCO();
                PartnerImportItemPOCOEllenorzes(importItemPoco, CimadatTipus.NemMeghatarozott);
                importItem.CopyErrorsFromPoco(importItemPoco);
            }
        }

        /// <summary>
        /// Waits 250 ms on a pool thread, then selects the first faulty row on the UI thread. It
        /// must be called from the UI thread, because that thread's context is captured for the
        /// continuation.
        /// </summary>
        private void PozicionaljAzElsoHibasra()
        {
            Task.Factory.StartNew(() =>
            {
                // DataGrid és az oszlopok átméreteződésének ideje
                System.Threading.Thread.Sleep(250);
            }).ContinueWith((t) =>
            {
                // Searches the view's source in its own order; when there are no faulty rows,
                // nothing is scrolled and the selection is left as it is.
                NemzetkoziPartnerImportItem firstFailed = ImportalandoPartnerTetelekCVS.View.SourceCollection.OfType<NemzetkoziPartnerImportItem>().FirstOrDefault(i => i.Hibas == true);
                if (firstFailed != null)
                {
                    MoveToPostionEvent(this, new MoveToPostionEventArgs(firstFailed));
                    SetKivalasztottImportalandoCimadatok(new ObservableCollection<object> { firstFailed });
                }
            }, TaskScheduler.FromCurrentSynchronizationContext());
        }

        /// <summary>
        /// Saves according to the current state. Every state except the import-row edit then
        /// reloads the address list.
        /// </summary>
        private void MentesSelectedEventHandler(object sender, EventArgs e)
        {
            switch (AktualisAllapot)
            {
                // Editing an import row changes only the in-memory import; nothing is saved to the
                // store and the list is not reloaded.
                case Allapot.PartnerImportPartnerAdatModositas:
                    ImportalandoPartnerAdatModositasa();
                    return;
                case Allapot.Modositas:
                    // The Ugyfeladat defaults from the base settings are passed along with the
                    // edited partner and address.
                    var beallitasok = new BeallitasokManager().GetAlapbeallitasok();
                    PartnerAdatokManager.UpdatePartnerEsCimadat(PartnerEntity, CimekEntity, beallitasok.Ugyfeladat1, beallitasok.Ugyfeladat2);
                    AktualisAllapot = Allapot.Bongeszes;
                    break;
                case Allapot.CimadatTorles:
                    AktualisAllapot = Allapot.Bongeszes;
                    break;
                case Allapot.PartnerTorles:
                    AktualisAllapot = Allapot.Bongeszes;
                    break;
                // A new address is tied to the edited partner's Id before it is saved; the partner
                // is then updated as well.
                case Allapot.UjCimadatRogzites:
                    CimekEntity.PartnerId = PartnerEntity.Id;
                    PartnerAdatokManager.SaveCimadat(CimekEntity);
                    PartnerAdatokManager.UpdatePartner(PartnerEntity);
                    AktualisAllapot = Allapot.Bongeszes;
                    break;
                // Saves the new partner together with its first address.
                case Allapot.UjPartnerRogzites:
                    PartnerAdatokManager.SavePartnerEsCimadat(PartnerEntity, CimekEntity, false, true, true, true);
                    AktualisAllapot = Allapot.Bongeszes;
                    break;
            }
            ReloadCimadatok();
        }

        /// <summary>
        /// Reloads the address list on a pool thread from a new local database unit of work and
        /// puts the result in place on the UI thread. Must be called from the UI thread.
        /// </summary>
        public void ReloadCimadatok()
        {            
            // Only the first selected row is kept; after the reload it is selected again as the
            // same object from the old list.
            var stekkeltCimadat = KivalasztottCimadatok != null && KivalasztottCimadatok.Count > 0 ? KivalasztottCimadatok[0] : null;

            App.Current.IsBusy = true;

            Task
                .Factory
                .StartNew<IList<NemzetkoziCimekEntity>>(() => new UnitOfWorkLocalDb().NemzetkoziPartnerRepo.Cimadatok())
                .ContinueWith((res) =>
                {
                    App.Current.IsBusy = false;
                    // Reading Result here re-throws any exception from the load on the UI thread;
                    // IsBusy has already been cleared one line above.
                    Cimadatok = res.Result;

                    if(stekkeltCimadat != null)
                    {
                        // A new collection is assigned, so bindings on the selection see the
                        // change.
                        KivalasztottCimadatok = new ObservableCollection<NemzetkoziCimekEntity>();
                        KivalasztottCimadatok.Add(stekkeltCimadat);
                    }
                }, TaskScheduler.FromCurrentSynchronizationContext());

            // Lets the dispatcher process the waiting higher-priority work, such as showing the
            // busy indicator, before the method returns.
            App.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, new Action(delegate { }));
        }

        /// <summary>
        /// Mirrors the detail panel: a non-null partner fills PartnerEntity and its selected
        /// address, and null clears both.
        /// </summary>
        private void PartnerAdatokView_OnPartnerChanged(object source, ucNemzetkoziPartnerAdatokViewModel.PartnerChangedEventArgs e)
        {
            if (e.Partner != null)
            {
                PartnerEntity = e.Partner.GetPartnerEntity();
                CimekEntity = e.Partner.KivalasztottCim;
                // Set from the presence of a partner only; the actual validation for saving is in
                // MentesCanExecute.
                ErvenyesPartnerEsCimadat = true;
            }
            else
            {
                PartnerEntity = null;
                CimekEntity = null;
                ErvenyesPartnerEsCimadat = false;
            }
        }

        /// <summary>
        /// Back from the export/import tile without importing: unsubscribes, releases the lock and
        /// returns to browsing.
        /// </summary>
        private void PartnerExpImpDataContext_OnVisszalepes(object source, EventArgs e)
        {
            PartnerExpImpTileViewModelDataContext.Visszalepes -= PartnerExpImpDataContext_OnVisszalepes;
            if (_partnerLock.isLocked())
            {
                _partnerLock.release();
            }
            AktualisAllapot = Allapot.Bongeszes;
        }

        /// <summary>
        /// The tile has delivered a file path, type and header flag; the import check starts with
        /// the lock still held.
        /// </summary>
        void PartnerExpImpTileViewModelDataContext_ImportalasParameterekOsszeallitasaMegtortent_EventHandler(object source, ucNemzetkoziPartnerTorzsExpImpViewModel.ProcessEndEventArgs e)
        {
            // Unsubscribed so that a later back event from the tile can no longer release the lock
            // during the import.
            PartnerExpImpTileViewModelDataContext.Visszalepes -= PartnerExpImpDataContext_OnVisszalepes;

            AktualisAllapot = Allapot.ImportalandoPartnerekEllenorzese;
            ImportalandoFajl = new ImportFile()
            {
                Path = e.FilePath,
                FileTipus = e.FileTipus,
                VanFejlec = e.VanFejlec
            };

            ImportalandoPartnerekEllenorzese();
        }
        #endregion

        /// <summary>
        /// Validates one import row in isolation and writes the result into the POCO. The partner
        /// data are checked first, and the address only when the partner is valid, so a row gets at
        /// most one error key.
        /// </summary>
        public void PartnerImportItemPOCOEllenorzes(NemzetkoziPartnerImportItemPOCO importItem, CimadatTipus cimadatTipus)
        {
            // A new list is assigned on every call, so errors from an earlier check never remain.
            importItem.ImportErrorKeys = new List<string>();

            NemzetkoziPartnerEntity partner = new NemzetkoziPartnerEntity();
            NemzetkoziCimekEntity cim = new NemzetkoziCimekEntity();
            importItem.AdjustPartner(partner);
            importItem.AdjustCimadat(cim);

            // The row is mapped into new entities so the logic layer's validators can check it.
            if (!NemzetkoziPartnerEllenorzes.ErvenyesPartnerAdat(partner, EllenorzesTipus.PartnerImportalas))
            {
                importItem.ImportErrorKeys.Add("ErvenytelenPartnerAdat");
            }
            else if (!NemzetkoziPartnerEllenorzes.ErvenyesCimadat(cim, cimadatTipus))
            {
                importItem.ImportErrorKeys.Add("ErvenytelenCimAdat");
            }

            // Status OK means the key list is empty; any key gives FALSE.
            if (importItem.ImportErrorKeys.Count == 0)
            {
                importItem.ImportStatusz = "OK";
            }
            else
            {
                importItem.ImportStatusz = "FALSE";
            }
        }

        #region Import ellenőrzés

        private delegate void ImportalandoPartnerEllenorzesDelegate(int PartnerIndex);

        private delegate void UpdateProgressBarDelegate(DependencyProperty dp, object value);

        /// <summary>
        /// Called in parallel for each POCO; checks the row and, on every third count, pushes
        /// progress to the UI through the dispatcher.
        /// </summary>
        public void ImportalandoPartnerEllenorzes(NemzetkoziPartnerImportItemPOCO importItem)
        {
            PartnerImportItemPOCOEllenorzes(importItem, CimadatTipus.NemMeghatarozott);

            // Interlocked keeps the counter exact across the parallel threads.
            System.Threading.Interlocked.Increment(ref _importBgEllenorzottDarab);
            // Updating only on multiples of 3 cuts the cross-thread Invoke calls to about a third
            // of the rows.
            if (_importBgEllenorzottDarab % 3 == 0)
            {
                this.Dispatcher.Invoke(new Action(() =>
                {
                    PartnerImportProgressBarValue = _importBgEllenorzottDarab;
                }));
            }
        }

        /// <summary>
        /// UI-thread completion of the check pass. A failure shows a read error and drops the
        /// import; otherwise it builds the grid rows and either saves at once or shows the errors.
        /// </summary>
        private void ImportalandoPartnerekEllenorzeseCompleted(Object sender, RunWorkerCompletedEventArgs e)
        {
            // Any exception while loading or checking, such as a file that cannot be read, ends
            // here and drops the import.
            if (e.Error != null)
            {
                DialogParameters dp = new DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"),
                    Header = Lokalizacio.Instance.GetUIString("ERROR")
                };
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, (s) => { });
                AktualisAllapot = Allapot.Bongeszes;
                ImportMemoryClean();
                return;
            }
            // Becomes true if any POCO carries an error key.
            bool hibas = false;
            ImportalandoPartnerTetelek = new ObservableCollection<NemzetkoziPartnerImportItem>();
            foreach (NemzetkoziPartnerImportItemPOCO poco in _importBgPartnerTetelek)
            {
                if (poco.ImportErrorKeys != null && poco.ImportErrorKeys.Count > 0)
                {
                    hibas = true;
                }
                ImportalandoPartnerTetelek.Add(NemzetkoziPartnerImportItem.FromPOCO(poco));
            }
            // Reset so the finished batch is not sent again by a later save.
            _importBgPartnerTetelek = new List<NemzetkoziPartnerImportItemPOCO>();
            // A new CollectionViewSource is created for each pass, which the import grid then
            // binds to.
            ImportalandoPartnerTetelekCVS = new CollectionViewSource();
            ImportalandoPartnerTetelekCVS.Source = ImportalandoPartnerTetelek;

            // With no faulty rows, the save starts immediately through the same event as the save
            // button.
            if (!hibas)
            {
                OnPartnerImportMentesSelected();
                return;
            }
            refreshImportHibasTetelekSzama();
            PozicionaljAzElsoHibasra();
        }

        /// <summary>
        /// Shows the count of faulty rows in the localized label and switches to import browsing.
        /// </summary>
        private void refreshImportHibasTetelekSzama()
        {
            SetValue(HibaLabelTextProperty, ImportalandoPartnerTetelek != null ? string.Format(Lokalizacio.Instance.GetUIString("PARTNERIMPORT_HIBAS_TETELEK"), ImportalandoPartnerTetelek.Where(p => p.Hibas).Count()) : string.Empty);
            // Uses SetValue directly, which skips the CLR setter; this state is not Bongeszes, so
            // no lock release would happen anyway.
            SetValue(AktualisAllapotProperty, Allapot.ImportalandoPartnerekBongeszese);
        }

        /// <summary>
        /// Starts a check pass on a BackgroundWorker. On the first pass the rows come from the
        /// file; on later passes they come from the rows already in the grid.
        /// </summary>
        private void ImportalandoPartnerekEllenorzese()
        {
            AktualisAllapot = Allapot.ImportalandoPartnerekEllenorzese;
            PartnerImportProgressBarValue = 0;
            _importBgEllenorzottDarab = 0;
            _importBgPartnerTetelek = new List<NemzetkoziPartnerImportItemPOCO>();
            // On the first pass ImportalandoPartnerTetelek is null, the list stays empty, and the
            // worker loads the file into it instead.
            if (ImportalandoPartnerTetelek != null && ImportalandoPartnerTetelek.Count > 0)
            {
                foreach (NemzetkoziPartnerImportItem partner in ImportalandoPartnerTetelek)
                {
                    _importBgPartnerTetelek.Add(partner.GetPOCO());
                }
            }

            ImportalandoPartnerekEllenorzeseWorker = new System.ComponentModel.BackgroundWorker();
            ImportalandoPartnerekEllenorzeseWorker.DoWork += ImportalandoPartnerekEllenorzese_DoWork;
            ImportalandoPartnerekEllenorzeseWorker.RunWorkerCompleted += ImportalandoPartnerekEllenorzeseCompleted;
            ImportalandoPartnerekEllenorzeseWorker.RunWorkerAsync();
        }

        /// <summary>
        /// Runs on a worker thread: loads the file if needed, sets the progress maximum, hands the
        /// batch to the logic layer and checks every row in parallel.
        /// </summary>
        private void ImportalandoPartnerekEllenorzese_DoWork(object sender, DoWorkEventArgs e)
        {
            // With no file chosen, it returns at once and the completion handler receives an empty
            // list.
            if (!ImportalandoFajl.HasValue) return;
            if (ImportalandoPartnerTetelek == null)
            {
                LoadPartnerImportFile(ImportalandoFajl.Value.Path, ImportalandoFajl.Value.FileTipus, ImportalandoFajl.Value.VanFejlec);
            }
            // The dependency property is set through the dispatcher, because this code runs on the
            // worker thread.
            this.Dispatcher.Invoke(new Action(() =>
            {
                PartnerImportProgressBarMaxValue = _importBgPartnerTetelek.Count;
            }));
            if (_importBgPartnerTetelek.Count > 0)
            {
                // Each POCO is turned into a partner entity holding its single address, and the
                // whole batch is set in the logic layer before the parallel check starts.
                Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.SetImportalandoPartnerek(
                    _importBgPartnerTetelek.Select(ibp =>
                    {
                        NemzetkoziPartnerEntity pe = new NemzetkoziPartnerEntity();
                        NemzetkoziCimekEntity ce = new NemzetkoziCimekEntity();
                        ibp.AdjustPartner(pe);
                        ibp.AdjustCimadat(ce);
                        pe.Cimek = new List<NemzetkoziCimekEntity>();
                        pe.Cimek.Add(ce);
                        return pe;
                    }).ToList()
                    );
                // Parallel.ForEach blocks until every row is checked, so the completion handler
                // sees final results.
                Parallel.ForEach(_importBgPartnerTetelek, ImportalandoPartnerEllenorzes);
            }
        }

        /// <summary>
        /// Sets KezbesitesiMod to "HA" on every loaded row that has it empty.
        /// </summary>
        private void KozelebbiCimekBontasaTelefonszamFormazas()
        {
            if (_importBgPartnerTetelek == null) return;
            foreach (NemzetkoziPartnerImportItemPOCO importItem in _importBgPartnerTetelek)
            {
                if (String.IsNullOrEmpty(importItem.KezbesitesiMod))
                {
                    importItem.KezbesitesiMod = "HA";
                }
            }
        }

        #endregion

        #region Import betöltés
        /// <summary>
        /// Builds a per-user CSV path under the install path's adatbazisok folder; for user id u1
        /// the name is __regipartnerek.u1.csv.
        /// </summary>
        private string GetRegiAdatbazisImportFileName()
        {
            return System.IO.Path.Combine(Cimiratkitolto.Model.Infrastructure.ApplicationInstallPath, "adatbazisok", string.Format("__regipartnerek.{0}.csv", App.Current.AktualisFelhasznalo.Azonosito));
        }

        /// <summary>
        /// Loads the chosen file into _importBgPartnerTetelek using the loader for its type; an
        /// unknown type loads nothing.
        /// </summary>
        private void LoadPartnerImportFile(string FilePath, GlobalStatic.KivalaszthatoTipus FileTipus, bool VanFejlec)
        {
            // Set to an empty collection while the data goes into the POCO list; the completion
            // handler replaces it later.
            ImportalandoPartnerTetelek = new ObservableCollection<NemzetkoziPartnerImportItem>();
            switch (FileTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    LoadPartnerImportFile_CSV(FilePath, VanFejlec);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    LoadPartnerImportFile_XLS(FilePath, VanFejlec);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    LoadPartnerImportFile_XLSX(FilePath, VanFejlec);
                    break;
                case GlobalStatic.KivalaszthatoTipus.XML:
                    LoadPartnerImportFile_XML(FilePath);
                    break;
            }
            // Runs after every loader, so rows from any format get the default KezbesitesiMod.
            KozelebbiCimekBontasaTelefonszamFormazas();
        }

        /// <summary>
        /// Reads every partner element anywhere in the document, one POCO per element, numbering
        /// Sorszam from 0. Expects _importBgPartnerTetelek to have been created already.
        /// </summary>
        private void LoadPartnerImportFile_XML(string FilePath)
        {
            XmlDocument d = new XmlDocument();
            // A null resolver stops XmlDocument from fetching external resources such as DTDs or
            // entities while loading.
            d.XmlResolver = null;
            // Because whitespace is preserved, values can carry line breaks and spaces, which
            // GetXMLNodeValue trims.
            d.PreserveWhitespace = true;
            d.Load(FilePath);

            int sorszam = 0;
            foreach (XmlElement p in d.SelectNodes("//partner"))
            {
                NemzetkoziPartnerImportItemPOCO importItem = new NemzetkoziPartnerImportItemPOCO
                {
                    Sorszam = sorszam++,
                    PartnerNev = GetXMLNodeValue(p, "nev"),
                    SzervezetNev = GetXMLNodeValue(p, "szervezetnev"),
                    Telefonszam = GetXMLNodeValue(p, "telefonszam"),
                    Fax = GetXMLNodeValue(p, "fax"),
                    Email = GetXMLNodeValue(p, "email"),
                    Ugyfeladat1 = GetXMLNodeValue(p, "ugyfeladat_1"),
                    Ugyfeladat2 = GetXMLNodeValue(p, "ugyfeladat_2"),
                    Partnerkod = GetXMLNodeValue(p, "partnerkod"),
                    KezbesitesiMod = "HA",
                    Iranyitoszam = GetXMLNodeValue(p, "irsz"),
                    OrszagKod = GetXMLNodeValue(p, "orszagkod"),
                    Cim = GetXMLNodeValue(p, "cim"),
                    Telepules = GetXMLNodeValue(p, "telepules"),
                    Megjegyzes = GetXMLNodeValue(p, "megjegyzes")
                };

                _importBgPartnerTetelek.Add(importItem);
            }
        }

        /// <summary>
        /// Reads a semicolon-separated file in the system's default ANSI encoding. Column names
        /// come from the header line or from the configured field order, and values map to POCO
        /// fields by name.
        /// </summary>
        private void LoadPartnerImportFile_CSV(string FilePath, bool VanFejlec)
        {
            List<string> Lines;
            List<string> sorrendbenOszlopok = new List<string>();

            Lines = System.IO.File.ReadAllLines(FilePath, System.Text.Encoding.Default).ToList();

            // With a header, its fields name the columns after apostrophes, commas and double
            // quotes are removed; without one, the saved import layout gives the order.
            if (VanFejlec)
            {
                foreach (string field in Lines[0].Replace("'", "").Replace(",", "").Replace("\"", "").Split(";".ToArray()).ToList())
                {
                    sorrendbenOszlopok.Add(field);
                }
            }
            else
            {
                using (BeallitasokManager module = new BeallitasokManager())
                {
                    foreach (string field in module.GetNemzetkoziPartnerImportSzerkezet().SorbarendezettMezok())
                    {
                        sorrendbenOszlopok.Add(field);
                    }
                }
            }

            bool elsoSor = true;
            int sorSzam = 1;
            foreach (string line in Lines)
            {
                // The first line is skipped only when it contains nev, whatever VanFejlec says; a
                // skipped line does not use up a Sorszam, so numbering starts at 1 with the first
                // data row.
                if (line.Contains("nev") && elsoSor) continue;

                NemzetkoziPartnerImportItemPOCO importItem = new NemzetkoziPartnerImportItemPOCO
                {
                    Sorszam = sorSzam++
                };
                List<string> fields = null;
                // The same stripping applies to values, so a commas-containing value like Main 1,
                // B becomes Main 1 B; the line is then split on semicolons.
                fields = line.Replace("'", "").Replace(",", "").Replace("\"", "").Split(";".ToArray()).ToList();

                for (int idx = 0; idx < sorrendbenOszlopok.Count; idx++)
                {
                    string fieldValue = "";
                    // A line with fewer fields than columns leaves the missing ones as empty
                    // strings, because the index error is caught.
                    try
                    {
                        fieldValue = fields[idx];
                    }
                    catch
                    {
                    }

                    // Columns with unknown names are ignored; for header nev;irsz;cim and line
                    // "Alpha";1111;Main 1 the row gets PartnerNev Alpha, Iranyitoszam 1111 and Cim
                    // Main 1.
                    switch (sorrendbenOszlopok[idx])
                    {
                        case "nev":
                            importItem.PartnerNev = fieldValue;
                            break;
                        case "szervezetnev":
                            importItem.SzervezetNev = fieldValue;
                            break;
                        case "telepules":
                            importItem.Telepules = fieldValue;
                            break;
                        case "orszagkod":
                            importItem.OrszagKod = fieldValue;
                            break;
                        case "cim":
                            importItem.Cim = fieldValue;
                            break;
                        case "irsz":
                            importItem.Iranyitoszam = fieldValue;
                            break;
                        case "telefonszam":
                            importItem.Telefonszam = fieldValue;
                            break;
                        case "fax":
                            importItem.Fax = fieldValue;
                            break;
                        case "email":
                            importItem.Email = fieldValue;
                            break;
                        case "ugyfeladat_1":
                            importItem.Ugyfeladat1 = fieldValue;
                            break;
                        case "ugyfeladat_2":
                            importItem.Ugyfeladat2 = fieldValue;
                            break;
                        case "partnerkod":
                            importItem.Partnerkod = fieldValue;
                            break;
                        case "megjegyzes":
                            importItem.Megjegyzes = fieldValue;
                            break;
                    }

                    // Cleared inside the column loop, so it switches off after the first row that
                    // has at least one column.
                    elsoSor = false;
                }
                importItem.KezbesitesiMod = "HA";

                _importBgPartnerTetelek.Add(importItem);
            }
        }

        /// <summary>
        /// Turns a table read from XLS or XLSX into POCOs, numbering Sorszam from 1, and reads each
        /// cell by column name.
        /// </summary>
        private void LoadPartnerImportDataTable(DataTable DataTable, bool VanFejlec)
        {
            List<string> sorrendbenOszlopok = new List<string>();

            if (_importBgPartnerTetelek == null)
            {
                _importBgPartnerTetelek = new List<NemzetkoziPartnerImportItemPOCO>();
            }

            // With a header, the table's own column names are used; without one, the columns are
            // renamed by position to the configured field names.
            if (VanFejlec)
            {
                foreach (DataColumn field in DataTable.Columns)
                {
                    sorrendbenOszlopok.Add(field.ColumnName);
                }
            }
            else
            {
                using (BeallitasokManager module = new BeallitasokManager())
                {
                    NemzetkoziPartnerImportSzerkezet s = module.GetNemzetkoziPartnerImportSzerkezet();
                    int i = 0;
                    foreach (string field in s.SorbarendezettMezok())
                    {
                        sorrendbenOszlopok.Add(field);

                        if (!string.IsNullOrEmpty(field))
                        {
                            // Renaming stops having an effect once the table has fewer columns
                            // than the configured layout; the index error is caught.
                            try
                            {
                                DataTable.Columns[i].ColumnName = field;
                            }
                            catch
                            {
                            }
                        }
                        i++;
                    }
                }
            }

            int sorSzam = 1;
            foreach (DataRow line in DataTable.Rows)
            {
                NemzetkoziPartnerImportItemPOCO importItem = new NemzetkoziPartnerImportItemPOCO
                {
                    Sorszam = sorSzam++
                };
                for (int idx = 0; idx < sorrendbenOszlopok.Count; idx++)
                {
                    string fieldValue = "";
                    // A cell whose column does not exist yields an empty string, because the
                    // lookup error is caught.
                    try
                    {
                        fieldValue = line[sorrendbenOszlopok[idx]].ToString();
                    }
                    catch
                    {
                    }

                    if (idx < sorrendbenOszlopok.Count)
                    {
                        switch (sorrendbenOszlopok[idx])
                        {
                            case "nev":
                                importItem.PartnerNev = fieldValue;
                                break;
                            case "szervezetnev":
                                importItem.SzervezetNev = fieldValue;
                                break;
                            case "orszagkod":
                                importItem.OrszagKod = fieldValue;
                                break;
                            case "telepules":
                                importItem.Telepules = fieldValue;
                                break;
                            case "cim":
                                importItem.Cim = fieldValue;
                                break;
                            case "irsz":
                                importItem.Iranyitoszam = fieldValue;
                                break;
                            case "telefonszam":
                                importItem.Telefonszam = fieldValue;
                                break;
                            case "fax":
                                importItem.Fax = fieldValue;
                                break;
                            case "email":
                                importItem.Email = fieldValue;
                                break;
                            case "ugyfeladat_1":
                                importItem.Ugyfeladat1 = fieldValue;
                                break;
                            case "ugyfeladat_2":
                                importItem.Ugyfeladat2 = fieldValue;
                                break;
                            case "partnerkod":
                                importItem.Partnerkod = fieldValue;
                                break;
                            case "megjegyzes":
                                importItem.Megjegyzes = fieldValue;
                                break;
                        }
                    }
                }

                importItem.KezbesitesiMod = "HA";

                _importBgPartnerTetelek.Add(importItem);
            }
        }

        /// <summary>
        /// Reads the first sheet listed in the Excel schema into a DataTable and passes it to the
        /// shared table loader. Requires at least one sheet.
        /// </summary>
        private void LoadPartnerImportFile_XLS(string FilePath, bool VanFejlec)
        {
            string s = "";
            DataTable dt;

            ExcelObjektum excelObject = new ExcelObjektum(FilePath);

            DataTable ds = excelObject.GetSchema();

            string[] arrSheetName = new string[ds.Rows.Count];
            int i = 0;
            foreach (DataRow row in ds.Rows)
            {
                s = row["TABLE_NAME"].ToString();
                arrSheetName[i] = s;
                i++;
            }
            // Only the first TABLE_NAME entry is used; any other sheets are ignored.
            s = arrSheetName[0];

            excelObject.SetHeader(VanFejlec);
            dt = excelObject.ReadTable(s);
            // The connection is closed before the rows are converted, which only uses the table
            // already in memory.
            excelObject.Connection.Close();
            LoadPartnerImportDataTable(dt, VanFejlec);
        }
        /// <summary>
        /// Reads an XLSX file through ImportHelper, which receives the localized read-error texts,
        /// and passes the result to the shared table loader.
        /// </summary>
        private void LoadPartnerImportFile_XLSX(string FilePath, bool VanFejlec)
        {
            DataTable results;

            ImportHelper IH = new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), false);
            IH.LoadfromXLSX(FilePath, null, out results, ImportHelper.ImportTetelekTipusa.NemzetkoziPartner);
            LoadPartnerImportDataTable(results, VanFejlec);
        }

        /// <summary>
        /// Returns the trimmed text of a child node, or an empty string when the node is missing;
        /// for a nev text of a newline, two spaces, Alpha, a space and a newline, the result is
        /// Alpha.
        /// </summary>
        private string GetXMLNodeValue(XmlElement XMLElement, string NodeName, bool TrimWhiteSpace = true)
        {
            try
            {
                // Line breaks are trimmed first and spaces second, so indented values lose both.
                string result = XMLElement.SelectSingleNode(NodeName).InnerText.Trim(new Char[] { '\n', '\r' });
                return TrimWhiteSpace ? result.Trim(new Char[] { ' ' }) : result;
            }
            catch
            {
                return "";
            }
        }
        /// <summary>
        /// Holds the file choice from the export/import tile; it is stored as a nullable so that no
        /// file chosen can be told apart.
        /// </summary>
        private struct ImportFile
        {
            public string Path;
            public GlobalStatic.KivalaszthatoTipus FileTipus;
            public bool VanFejlec;
        }
        #endregion

    }
}
