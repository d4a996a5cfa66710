/*
 * Holds the state behind the PartnerTorzs tile as WPF dependency properties: the
 * PartnerEntity/CimekEntity grid, the current Allapot, the edit and export/import sub-view-models,
 * and the import review rows. It drives editing, deleting and file import of partners. Each
 * RelayCommand only raises a matching event, and the constructor subscribes this class's own
 * handlers to those events, so control runs command → OnXxxSelected → event → handler. Handlers
 * that start an edit or import take _partnerLock; it is released when AktualisAllapot is set to
 * Bongeszes through the property, by Megsem, on Visszalepes, or in ImportMemoryClean. An import
 * reads a CSV, XLS, XLSX or XML file into PartnerImportItemPOCO objects on a BackgroundWorker and
 * checks them in parallel. The checked items become PartnerImportItem rows for review, and the
 * valid ones are saved on a second worker. A per-user CSV found after login goes through the same
 * path.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Data;
using System.Windows.Threading;
using System.Xml;

using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;

using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// Derives from DependencyObject so its state lives in registered dependency properties that
    /// XAML can bind to. A DependencyObject belongs to the thread that created it, which is why
    /// worker-thread code below sets properties only through this.Dispatcher.Invoke.
    /// </summary>
    internal class ucPartnerekViewModel : DependencyObject
    {
        /// <summary>
        /// Each static field backs the public property of the same name further down. WPF bindings
        /// write through SetValue directly, so logic in a CLR setter (such as the lock release in
        /// AktualisAllapot) runs only when code assigns the property, not when a binding does.
        /// </summary>
        public static DependencyProperty CimadatokProperty = DependencyProperty.Register("Cimadatok", typeof(List<CimekEntity>), typeof(ucPartnerekViewModel));
        public static DependencyProperty HibaLabelTextProperty = DependencyProperty.Register("HibaLabelText", typeof(string), typeof(ucPartnerekViewModel));
        public static DependencyProperty AktualisAllapotProperty = DependencyProperty.Register("AktualisAllapot", typeof(Allapot), typeof(ucPartnerekViewModel));
        /// <summary>
        /// Selection of the address grid, always replaced as a whole by SetKivalasztottCimadatok or
        /// ReloadCimadatok. The add and edit handlers read only element [0]; address deletion
        /// passes every element.
        /// </summary>
        public static DependencyProperty KivalasztottCimadatokProperty = DependencyProperty.Register("KivalasztottCimadatok", typeof(ObservableCollection<CimekEntity>), typeof(ucPartnerekViewModel), new PropertyMetadata(OnKivalasztottCimadatokPropertyChanged));

        public static DependencyProperty CimekEntityProperty = DependencyProperty.Register("CimekEntity", typeof(CimekEntity), typeof(ucPartnerekViewModel));
        public static DependencyProperty PartnerEntityProperty = DependencyProperty.Register("PartnerEntity", typeof(PartnerEntity), typeof(ucPartnerekViewModel));
        /// <summary>
        /// A fresh ucPartnerAdatokViewModel is assigned each time an edit starts, and its
        /// PartnerChanged event feeds PartnerEntity, CimekEntity and ErvenyesPartnerEsCimadat.
        /// </summary>
        public static DependencyProperty PartnerAdatokDataContextProperty = DependencyProperty.Register("PartnerAdatokDataContext", typeof(ucPartnerAdatokViewModel), typeof(ucPartnerekViewModel), new PropertyMetadata(OnPartnerAdatokDataContextPropertyChanged));

        /// <summary>
        /// Replaced with a new instance on each export/import start, and also in
        /// RegiAdatbazisImportSzuksegesEventHandler.
        /// </summary>
        public static DependencyProperty PartnerExpImpTileViewModelProperty = DependencyProperty.Register("PartnerExpImpTileViewModel", typeof(ucPartnerExpImpTileViewModel), typeof(ucPartnerekViewModel), new PropertyMetadata(OnPartnerExpImpTileViewModelPropertyChanged));
        public static DependencyProperty ErvenyesPartnerEsCimadatProperty = DependencyProperty.Register("ErvenyesPartnerEsCimadat", typeof(bool), typeof(ucPartnerekViewModel), new PropertyMetadata(OnErvenyesPartnerEsCimadatPropertyChanged));
        /// <summary>
        /// Describes the file the check worker should read. It stays null until an import sets it,
        /// and ImportalandoPartnerekEllenorzese_DoWork reads nothing while it is null.
        /// </summary>
        private ImportFile? ImportalandoFajl;
        /// <summary>
        /// Wraps ImportalandoPartnerTetelek for the review grid. A new instance is created when a
        /// check completes, its Source is swapped after import rows are deleted, and
        /// ImportMemoryClean sets it to null.
        /// </summary>
        public static readonly DependencyProperty ImportalandoPartnerTetelekCVSProperty = DependencyProperty.Register("ImportalandoPartnerTetelekCVS", typeof(CollectionViewSource), typeof(ucPartnerekViewModel));
        public static readonly DependencyProperty KivalasztottImportTetelekProperty = DependencyProperty.Register("KivalasztottImportTetelek", typeof(ObservableCollection<PartnerImportItem>), typeof(ucPartnerekViewModel));
        public static readonly DependencyProperty ImportalandoPartnerTetelekMentesVisibilityProperty = DependencyProperty.Register("ImportalandoPartnerTetelekMentesVisibility", typeof(Visibility), typeof(ucPartnerekViewModel));
        public static readonly DependencyProperty ImportalandoPartnerTetelekMegsemVisibilityProperty = DependencyProperty.Register("ImportalandoPartnerTetelekMegsemVisibility", typeof(Visibility), typeof(ucPartnerekViewModel));
        /// <summary>
        /// The value is the checked-item counter and the maximum is the number of POCOs loaded, so
        /// with 120 rows the bar runs from 0 towards 120.
        /// </summary>
        public static readonly DependencyProperty PartnerImportProgressBarValueProperty = DependencyProperty.Register("PartnerImportProgressBarValue", typeof(int), typeof(ucPartnerekViewModel));
        public static readonly DependencyProperty PartnerImportProgressBarMaxValueProperty = DependencyProperty.Register("PartnerImportProgressBarMaxValue", typeof(int), typeof(ucPartnerekViewModel));
        /// <summary>
        /// True only while the save worker started by ImportaltAdatokMentese runs; its completion
        /// handler clears it.
        /// </summary>
        public static readonly DependencyProperty HomokoraProperty = DependencyProperty.Register("Homokora", typeof(bool), typeof(ucPartnerekViewModel));
        public static readonly DependencyProperty ProgressHeaderProperty = DependencyProperty.Register("ProgressHeader", typeof(string), typeof(ucPartnerekViewModel));
        /// <summary>
        /// Recomputed by shallRefresh when RefreshCommand is first read, and then every 30 seconds
        /// by refreshTimer.
        /// </summary>
        public static readonly DependencyProperty RefreshEnabledProperty = DependencyProperty.Register("RefreshEnabled", typeof(bool), typeof(ucPartnerekViewModel));
        public static readonly DependencyProperty ImportalandoPartnerTetelekFejlecProperty = DependencyProperty.Register("ImportalandoPartnerTetelekFejlec", typeof(string), typeof(ucPartnerekViewModel));

        /// <summary>
        /// Shared through App.Current.TryAquireLock. The new-partner, new-address, edit,
        /// address-delete and export/import handlers take it. It is released on return to
        /// Bongeszes, by Megsem, on Visszalepes and in ImportMemoryClean, each time only after
        /// checking isLocked().
        /// </summary>
        private readonly ILock _partnerLock;

        /// <summary>
        /// Review rows on the UI side. Null means no import data is held; only in that case does
        /// the check worker read ImportalandoFajl from disk, otherwise it re-checks these rows.
        /// </summary>
        private ObservableCollection<PartnerImportItem> ImportalandoPartnerTetelek;

        public string ImportalandoPartnerTetelekFejlec { get; set; }

        /// <summary>
        /// One field serves two workers in turn: the check worker started by
        /// ImportalandoPartnerekEllenorzese and the save worker started by ImportaltAdatokMentese.
        /// Each start creates a new BackgroundWorker.
        /// </summary>
        private BackgroundWorker ImportalandoPartnerekEllenorzeseWorker;
        /// <summary>
        /// Replaced by a new instance whenever this tile is maximized while browsing.
        /// </summary>
        private PartnerAdatokManager PartnerAdatokManager;
        /// <summary>
        /// Entry registered in the after-login action chain. It is set to null once finished() has
        /// been called, so RegiAdatokMigralasaLezarult signals it only once.
        /// </summary>
        private ActionChainItem RegiAdatbazisImportAction;
        /// <summary>
        /// True while the CSV from GetRegiAdatbazisImportFileName is being imported. While it is
        /// true, RegiAdatokMigralasaLezarult deletes that file, so the error paths clear the flag
        /// first to keep the file.
        /// </summary>
        private bool RegiAdatotMigralasaSzukseges = false;
        /// <summary>
        /// Optional hook set from outside. It is called with each new ucPartnerAdatokViewModel
        /// before that view model becomes PartnerAdatokDataContext.
        /// </summary>
        internal Action<ucPartnerAdatokViewModel> ReloadPartnerAdatokControl;
        /// <summary>
        /// Count of checked POCOs. Parallel threads increment it with Interlocked; it is reset to 0
        /// before each check and in ImportMemoryClean.
        /// </summary>
        private int _importBgEllenorzottDarab;

        public ucPartnerekViewModel()
        {
            // In the designer the constructor stops here, leaving the manager, the lock and every
            // event subscription unset.
            if (DesignerProperties.GetIsInDesignMode(this) == true) return;  //https://msdn.microsoft.com/en-us/library/system.componentmodel.designerproperties.getisindesignmode.aspx
            PartnerAdatokManager = new PartnerAdatokManager(true);
            // The view model listens to its own command events, so outside subscribers to the same
            // events run alongside these handlers.
            UjPartnerSelected += UjPartnerSelectedEventHandler;
            UgyfeladatTorlesSelected += UgyfeladatTorlesSelectedEventHandler;
            UjCimSelected += UjCimSelectedEventHandler;
            ModositasSelected += ModositasSelectedEventHandler;
            CimTorlesSelected += CimTorlesSelectedEventHandler;

            ExportImportSelected += ExportImportSelectedEventHandler;

            MegsemSelected += MegsemSelectedEventHandler;
            MentesSelected += MentesSelectedEventHandler;

            // The lock must exist before AktualisAllapot is assigned below, because that
            // property's setter calls _partnerLock.isLocked().
            _partnerLock = LockManager.createPartnerImportLock();

            PartnerImportMentesSelected += PartnerImportMentesSelectedEventHandler;
            ImportMegsemSelected += ImportMegsemSelectedEventHandler;
            PartnerImportPartnerModositasSelected += PartnerImportPartnerModositasSelectedEventHandler;
            PartnerImportPartnerTorlesSelected += PartnerImportPartnerTorlesSelectedEventHandler;
            // Megsem is visible by default; only the import started from
            // RegiAdatbazisImportSzuksegesEventHandler hides it.
            ImportalandoPartnerTetelekMegsemVisibility = Visibility.Visible;
            SetValue(ImportalandoPartnerTetelekFejlecProperty, Lokalizacio.Instance.GetUIString("PARTNERIMPORTTITLE"));
            // Starting in Bongeszes goes through the setter, which releases _partnerLock only if
            // it is already locked.
            AktualisAllapot = Allapot.Bongeszes;

            // Lets the main window's tile state changes reload the grid when this tile is
            // maximized while browsing.
            App.Current.TileStateChanged += MainWindowTileStateChangedEventHandler;

            // Registers the file check in the after-login chain at position 10 and asks
            // App.Current to run the chain. RegiAdatokMigralasaLezarult calls finished() on this
            // action on every outcome of the check.
            RegiAdatbazisImportAction = new ActionChainItem(RegiAdatbazisImportSzuksegesEventHandler);
            App.Current.AddAfterLoiginAction(10, RegiAdatbazisImportAction);
            App.Current.RunActionChain();

            // Starts with no busy indicator and an empty progress header; the save worker sets
            // both later.
            Homokora = false;
            ProgressHeader = "";
        }

        #region Bindable properties

        public IList<CimekEntity> Cimadatok
        {
            get
            {
                return (IList<CimekEntity>)GetValue(ucPartnerekViewModel.CimadatokProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.CimadatokProperty, value);
            }
        }

        public string HibaLabelText
        {
            get
            {
                return (string)GetValue(ucPartnerekViewModel.HibaLabelTextProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.HibaLabelTextProperty, value);
            }
        }

        public Allapot AktualisAllapot
        {
            get
            {
                return (Allapot)GetValue(ucPartnerekViewModel.AktualisAllapotProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.AktualisAllapotProperty, value);
                // Entering Bongeszes through this setter is the common release point for
                // _partnerLock. States set through SetValue directly, as
                // refreshImportHibasTetelekSzama does, skip this check.
                if (value == Allapot.Bongeszes && _partnerLock.isLocked())
                {
                    _partnerLock.release();
                }
            }
        }

        public ObservableCollection<CimekEntity> KivalasztottCimadatok
        {
            get
            {
                return (ObservableCollection<CimekEntity>)GetValue(ucPartnerekViewModel.KivalasztottCimadatokProperty);

            }
            set
            {
                SetValue(ucPartnerekViewModel.KivalasztottCimadatokProperty, value);
            }
        }

        public CimekEntity CimekEntity
        {
            get
            {
                return (CimekEntity)GetValue(ucPartnerekViewModel.CimekEntityProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.CimekEntityProperty, value);
            }
        }

        public PartnerEntity PartnerEntity
        {
            get
            {
                return (PartnerEntity)GetValue(ucPartnerekViewModel.PartnerEntityProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.PartnerEntityProperty, value);
            }
        }

        public ucPartnerAdatokViewModel PartnerAdatokDataContext
        {
            get
            {
                return (ucPartnerAdatokViewModel)GetValue(ucPartnerekViewModel.PartnerAdatokDataContextProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.PartnerAdatokDataContextProperty, value);
            }
        }

        public ucPartnerExpImpTileViewModel PartnerExpImpTileViewModelDataContext
        {
            get
            {
                return (ucPartnerExpImpTileViewModel)GetValue(ucPartnerekViewModel.PartnerExpImpTileViewModelProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.PartnerExpImpTileViewModelProperty, value);
            }
        }

        public bool ErvenyesPartnerEsCimadat
        {
            get
            {
                return (bool)GetValue(ucPartnerekViewModel.ErvenyesPartnerEsCimadatProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.ErvenyesPartnerEsCimadatProperty, value);
            }
        }

        public CollectionViewSource ImportalandoPartnerTetelekCVS
        {
            get
            {
                return (CollectionViewSource)this.GetValue(ucPartnerekViewModel.ImportalandoPartnerTetelekCVSProperty);
            }
            set
            {
                this.SetValue(ucPartnerekViewModel.ImportalandoPartnerTetelekCVSProperty, value);
            }
        }

        public ObservableCollection<PartnerImportItem> KivalasztottImportTetelek
        {
            get
            {
                return (ObservableCollection<PartnerImportItem>)GetValue(ucPartnerekViewModel.KivalasztottImportTetelekProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.KivalasztottImportTetelekProperty, value);
            }
        }

        public Visibility ImportalandoPartnerTetelekMentesVisibility
        {
            get
            {
                return (Visibility)this.GetValue(ucPartnerekViewModel.ImportalandoPartnerTetelekMentesVisibilityProperty);
            }
            set
            {
                this.SetValue(ucPartnerekViewModel.ImportalandoPartnerTetelekMentesVisibilityProperty, value);
            }
        }
        public Visibility ImportalandoPartnerTetelekMegsemVisibility
        {
            get
            {
                return (Visibility)this.GetValue(ucPartnerekViewModel.ImportalandoPartnerTetelekMegsemVisibilityProperty);
            }
            set
            {
                this.SetValue(ucPartnerekViewModel.ImportalandoPartnerTetelekMegsemVisibilityProperty, value);
            }
        }

        public int PartnerImportProgressBarValue
        {
            get
            {
                return (int)this.GetValue(ucPartnerekViewModel.PartnerImportProgressBarValueProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.PartnerImportProgressBarValueProperty, value);
            }
        }

        public int PartnerImportProgressBarMaxValue
        {
            get
            {
                return (int)GetValue(ucPartnerekViewModel.PartnerImportProgressBarMaxValueProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.PartnerImportProgressBarMaxValueProperty, value);
            }
        }

        public bool Homokora
        {
            get
            {
                return (bool)GetValue(ucPartnerekViewModel.HomokoraProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.HomokoraProperty, value);
            }
        }

        public string ProgressHeader
        {
            get
            {
                return (string)GetValue(ucPartnerekViewModel.ProgressHeaderProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.ProgressHeaderProperty, value);
            }
        }

        public bool RefreshEnabled
        {
            get
            {
                return (bool)GetValue(ucPartnerekViewModel.RefreshEnabledProperty);
            }
            set
            {
                SetValue(ucPartnerekViewModel.RefreshEnabledProperty, value);
            }
        }
        #endregion Bindable properties

        #region Commands

        /// <summary>
        /// Each command is created on first read and then cached. Its execute method only raises
        /// the matching event; the handlers wired in the constructor hold the logic.
        /// </summary>
        private RelayCommand _PartnerImportMentesCommand;
        public RelayCommand PartnerImportMentesCommand
        {
            get { return _PartnerImportMentesCommand ?? (_PartnerImportMentesCommand = new RelayCommand(PartnerImportMentesExecute)); }
        }

        private RelayCommand _PartnerImportPartnerTorlesCommand;
        public RelayCommand PartnerImportPartnerTorlesCommand
        {
            get { return _PartnerImportPartnerTorlesCommand ?? (_PartnerImportPartnerTorlesCommand = new RelayCommand(PartnerImportPartnerTorlesExecute)); }
        }

        private RelayCommand _PartnerImportPartnerModositasCommand;
        public RelayCommand PartnerImportPartnerModositasCommand
        {
            get { return _PartnerImportPartnerModositasCommand ?? (_PartnerImportPartnerModositasCommand = new RelayCommand(PartnerImportPartnerModositasExecute)); }
        }

        private RelayCommand _ImportMegsemCommand;
        public RelayCommand ImportMegsemCommand
        {
            get { return _ImportMegsemCommand ?? (_ImportMegsemCommand = new RelayCommand(ImportMegsemExecute)); }
        }



        private RelayCommand _UjPartnerCommand;
        public RelayCommand UjPartnerCommand
        {
            get { return _UjPartnerCommand ?? (_UjPartnerCommand = new RelayCommand(UjPartnerExecute)); }
        }

        private RelayCommand _UgyfeladatTorlesCommand;
        public RelayCommand UgyfeladatTorlesCommand
        {
            get { return _UgyfeladatTorlesCommand ?? (_UgyfeladatTorlesCommand = new RelayCommand(UgyfeladatTorlesExecute)); }
        }

        private RelayCommand _UjCimCommand;
        public RelayCommand UjCimCommand
        {
            get { return _UjCimCommand ?? (_UjCimCommand = new RelayCommand(UjCimExecute)); }
        }

        private RelayCommand _ModositasCommand;
        public RelayCommand ModositasCommand
        {
            get { return _ModositasCommand ?? (_ModositasCommand = new RelayCommand(ModositasExecute)); }
        }

        private RelayCommand _ExportImportCommand;
        public RelayCommand ExportImportCommand
        {
            get { return _ExportImportCommand ?? (_ExportImportCommand = new RelayCommand(ExportImportExecute)); }
        }

        private RelayCommand _VisszaCommand;
        public RelayCommand VisszaCommand
        {
            get { return _VisszaCommand ?? (_VisszaCommand = new RelayCommand(VisszaExecute)); }
        }

        private RelayCommand _CimTorlesCommand;
        public RelayCommand CimTorlesCommand
        {
            get { return _CimTorlesCommand ?? (_CimTorlesCommand = new RelayCommand(CimTorlesExecute)); }
        }

        private RelayCommand _MegsemCommand;
        public RelayCommand MegsemCommand
        {
            get { return _MegsemCommand ?? (_MegsemCommand = new RelayCommand(MegsemExecute)); }
        }

        private RelayCommand _MentesCommand;
        public RelayCommand MentesCommand
        {
            get { return _MentesCommand ?? (_MentesCommand = new RelayCommand(MentesExecute)); }
        }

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
        /// Vissza is raised directly and has no handler in this class, so only outside subscribers
        /// react to it.
        /// </summary>
        public event EventHandler Vissza;
        private void VisszaExecute()
        {
            if (Vissza != null)
                Vissza(this, EventArgs.Empty);
        }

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
        /// Starts with an empty handler, so PozicionaljAzElsoHibasra can raise it without a null
        /// check.
        /// </summary>
        public event EventHandler<MoveToPostionEventArgs> MoveToPostionEvent = (a,b) => { };

        private RelayCommand refreshCommand;

        private DispatcherTimer refreshTimer;
        /// <summary>
        /// Reading this property for the first time also creates and starts a 30-second
        /// DispatcherTimer that keeps RefreshEnabled in step with shallRefresh. Later reads return
        /// the cached command.
        /// </summary>
        public RelayCommand RefreshCommand
        {
            get
            {
                if (refreshCommand == null)
                {
                    refreshCommand = new RelayCommand(Refresh, () => true);

                    refreshTimer = new DispatcherTimer
                    {
                        Interval = new TimeSpan(0, 0, 30)
                    };
                    // Sets the initial value at once, so the button state is right before the
                    // first tick arrives 30 seconds later.
                    RefreshEnabled = shallRefresh();

                    refreshTimer.Tick += (object o, EventArgs a) =>
                    {
                        RefreshEnabled = shallRefresh();
                    };

                    refreshTimer.Start();
             }
                return refreshCommand;
            }
        }

        /// <summary>
        /// Returns the SessionManager result of VanMasEbbeACegbeBejelentkezettFelhasznalo;
        /// RefreshEnabled follows it on every timer tick.
        /// </summary>
        private bool shallRefresh()
        {
            return SessionManager.Instance.VanMasEbbeACegbeBejelentkezettFelhasznalo();

        }
        /// <summary>
        /// Reloads the grid asynchronously through ReloadCimadatok, keeping the first selected row.
        /// </summary>
        private void Refresh()
        {
            ReloadCimadatok();
        }





        public static void OnKivalasztottCimadatokPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
        }

        /// <summary>
        /// Converts the grid's selected-items object into a typed collection. Any value that is not
        /// an ObservableCollection&lt;object&gt;, null included, yields an empty selection. Items
        /// of another type enter as null through the as cast.
        /// </summary>
        public void SetKivalasztottImportalandoCimadatok(object value)
        {
            ObservableCollection<PartnerImportItem> newCol = new ObservableCollection<PartnerImportItem>();
            if (value != null && value is ObservableCollection<object>)
            {
                foreach (object o in (ObservableCollection<object>)value)
                {
                    newCol.Add(o as PartnerImportItem);
                }
            }
            KivalasztottImportTetelek = newCol;
        }

        /// <summary>
        /// Same conversion for the address grid. Passing null clears the selection, as
        /// CimTorlesAnswerProcess does after a delete.
        /// </summary>
        public void SetKivalasztottCimadatok(object value)
        {
            ObservableCollection<CimekEntity> newCol = new ObservableCollection<CimekEntity>();
            if (value != null && value is ObservableCollection<object>)
            {
                foreach (object o in (ObservableCollection<object>)value)
                {
                    newCol.Add(o as CimekEntity);
                }
            }
            KivalasztottCimadatok = newCol;
        }

        public static void OnPartnerAdatokDataContextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
        }

        public static void OnPartnerExpImpTileViewModelPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
        }

        public static void OnErvenyesPartnerEsCimadatPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {

        }

        /// <summary>
        /// Sets any dependency property to value; the caller chooses the property and must be on
        /// the UI thread.
        /// </summary>
        public void SetPartnerImportProgressBarValue(DependencyProperty dp, object value)
        {
            SetValue(dp, value);
        }

        /// <summary>
        /// Path of the per-user CSV in the install folder's adatbazisok directory. For example, an
        /// Azonosito of 42 gives adatbazisok\__regipartnerek.42.csv. It reads
        /// App.Current.AktualisFelhasznalo, so it needs a logged-in user.
        /// </summary>
        private string GetRegiAdatbazisImportFileName()
        {
            return Path.Combine(Infrastructure.ApplicationInstallPath, "adatbazisok", String.Format("__regipartnerek.{0}.csv", App.Current.AktualisFelhasznalo.Azonosito));
        }

        /// <summary>
        /// Without the file it only closes the chain entry. With the file, the user is asked: No
        /// deletes the file, and Yes builds an ImportFile for that CSV with a header row and starts
        /// the usual check. That check's completion or failure later calls
        /// RegiAdatokMigralasaLezarult.
        /// </summary>
        private void RegiAdatbazisImportSzuksegesEventHandler()
        {
            if (File.Exists(GetRegiAdatbazisImportFileName()))
            {
                try
                {
                    // userChoice is read right after Confirm returns, so it is true only if the
                    // Closed callback has already run with DialogResult true by then.
                    bool userChoice = false;
                    DialogParameters dp = new DialogParameters();
                    dp.Header = Lokalizacio.Instance.GetUIString("KERDES");
                    dp.Content = Lokalizacio.Instance.GetUIString("PARTNER_ADAT_MIGRALAS_KERDES");
                    dp.OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN");
                    dp.CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM");
                    dp.Closed = (object o, WindowClosedEventArgs a) =>
                    {
                        userChoice = a.DialogResult != null && a.DialogResult == true;
                    };

                    MainWindow.Confirm(dp);
                    if (!userChoice)
                    {
                        // Declining deletes the file before closing the entry, so the File.Exists
                        // test fails at the next run and the question is not asked again.
                        File.Delete(GetRegiAdatbazisImportFileName());
                        RegiAdatotMigralasaSzukseges = false;
                        ImportalandoPartnerTetelekMegsemVisibility = Visibility.Visible;
                        RegiAdatokMigralasaLezarult();
                        return;
                    }

                    Logolas.Instance.Info("RegiAdatbazisImportSzukseges: ");
                    RegiAdatotMigralasaSzukseges = true;
                    #region partnerImportFile Összeállítása
                    // The check worker reads this struct; VanFejlec true makes
                    // LoadPartnerImportFile_CSV take the column names from the file's first line.
                    ImportalandoFajl = new ImportFile()
                    {
                        Path = GetRegiAdatbazisImportFileName(),
                        FileTipus = GlobalStatic.KivalaszthatoTipus.CSV,
                        VanFejlec = true
                    };
                    #endregion partnerImportFile összeállítása
                    // ImportalandoPartnerekEllenorzeseCompleted keeps Megsem hidden while rows
                    // exist, and the error and end paths make it visible again.
                    ImportalandoPartnerTetelekMegsemVisibility = Visibility.Hidden;
                    AktualisAllapot = Allapot.ImportalandoPartnerekEllenorzese;
                    SetValue(ImportalandoPartnerTetelekFejlecProperty, Lokalizacio.Instance.GetUIString("REGIADATBAZISMIGRACIOJATITLE"));
                    PartnerExpImpTileViewModelDataContext = new ucPartnerExpImpTileViewModel();
                    // Maximizes the tile for the review; RegiAdatokMigralasaLezarult later calls
                    // MaximizeTile with false.
                    App.Current.MaximizeTile(App.TileTipusok.PartnerTorzs, true);
                    // Starts the check worker and returns before the file has been read.
                    ImportalandoPartnerekEllenorzese();

                }
                catch
                {
                    // Any exception while setting up the import is reported here, including a
                    // failing dialog or file delete. The chain entry is closed only when the alert
                    // closes, and the file stays in place.
                    DialogParameters dp = new DialogParameters();
                    dp.Header = Lokalizacio.Instance.GetUIString("ERROR");
                    dp.Content = Lokalizacio.Instance.GetUIString("REGIADAT_PARNER_ERROR");
                    dp.Closed = (object o, WindowClosedEventArgs a) =>
                    {
                        RegiAdatokMigralasaLezarult();
                    };

                    MainWindow.Alert(dp);
                    // nem töröljük, hátha legközelebb működik majd a beolvasás

                }
            }
            else
            {
                RegiAdatokMigralasaLezarult();
            }
        }

        /// <summary>
        /// Common end for the file check, called on decline, error, cancel and after saving. Repeat
        /// calls do no second delete and no second finished(), because the first call clears the
        /// flag and nulls the action.
        /// </summary>
        private void RegiAdatokMigralasaLezarult()
        {
            // Deletes the file only if the import is still flagged; the error handlers clear the
            // flag first so the file survives.
            if (RegiAdatotMigralasaSzukseges)
            {
                File.Delete(GetRegiAdatbazisImportFileName());
                RegiAdatotMigralasaSzukseges = false;
                ImportalandoPartnerTetelekMegsemVisibility = Visibility.Visible;
            }
            if (RegiAdatbazisImportAction != null)
            {
                RegiAdatbazisImportAction.finished();
            }
            RegiAdatbazisImportAction = null;
            // MaximizeTile is called with false on every call, including when no file existed.
            App.Current.MaximizeTile(App.TileTipusok.PartnerTorzs, false);
        }

        /// <summary>
        /// Reloads the grid synchronously with a new PartnerAdatokManager, but only when
        /// tilePartnerTorzs becomes maximized and the state is Bongeszes, so no edit or import is
        /// disturbed.
        /// </summary>
        private void MainWindowTileStateChangedEventHandler(RadTileViewItem RadTileViewItem)
        {
            if (RadTileViewItem.Name == "tilePartnerTorzs" && RadTileViewItem.TileState == TileViewItemState.Maximized
                && AktualisAllapot == Allapot.Bongeszes)
            {
                PartnerAdatokManager = new PartnerAdatokManager(true);
                Cimadatok = PartnerAdatokManager.Cimadatok();
            }
        }
        /// <summary>
        /// Takes the lock first and gives up silently if it cannot. The edit view model is then
        /// passed to ReloadPartnerAdatokControl before becoming the DataContext, and the state
        /// change to UjPartnerRogzites comes last.
        /// </summary>
        private void UjPartnerSelectedEventHandler(object sender, EventArgs e)
        {
            if (!App.Current.TryAquireLock(_partnerLock))
            {
                return;
            }

            ucPartnerAdatokViewModel partnerAdatokData = new ucPartnerAdatokViewModel(ucPartnerAdatokViewModel.Partner.CimadatTipus.NemMeghatarozott,
                ucPartnerAdatokViewModel.Uzemmod.UjPartnerRogzites,
                null, null, true, true, false, false);
            if (ReloadPartnerAdatokControl != null)
            {
                ReloadPartnerAdatokControl(partnerAdatokData);
            }
            PartnerAdatokDataContext = partnerAdatokData;
            PartnerAdatokDataContext.PartnerChanged += PartnerAdatokView_OnPartnerChanged;

            AktualisAllapot = Allapot.UjPartnerRogzites;
        }

        /// <summary>
        /// Deletes every Ugyfeladat after confirmation without taking _partnerLock. The final
        /// Bongeszes assignment releases the lock if it is held.
        /// </summary>
        private void UgyfeladatTorlesSelectedEventHandler(object sender, EventArgs e)
        {
            // As in the startup question, userChoice is true only if the Closed callback ran
            // before Confirm returned.
            bool userChoice = false;
            DialogParameters dp = new DialogParameters();
            dp.Header = Lokalizacio.Instance.GetUIString("KERDES");
            dp.Content = Lokalizacio.Instance.GetUIString("UGYFELADAT_TORLES_MEGEROSITES");
            dp.OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN");
            dp.CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM");
            dp.Closed = (object o, WindowClosedEventArgs a) =>
            {
                userChoice = a.DialogResult != null && a.DialogResult == true;
            };
            MainWindow.Confirm(dp);
            if (!userChoice)
            {
                return;
            }
            PartnerAdatokManager.DeleteAllUgyfeladat();
            Cimadatok = PartnerAdatokManager.Cimadatok(true);
            AktualisAllapot = Allapot.Bongeszes;
        }

        /// <summary>
        /// The existence check comes before the lock, so a stale selection returns without leaving
        /// _partnerLock held. The new address belongs to the partner of selection [0]. The check
        /// needs a non-null selection, and [0] needs at least one selected item.
        /// </summary>
        private void UjCimSelectedEventHandler(object sender, EventArgs e)
        {
            if (!KivalasztottTetelekLeteznekMeg())
            {
                return;
            }

            if (!App.Current.TryAquireLock(_partnerLock))
            {
                return;
            }

            ucPartnerAdatokViewModel partnerAdatokData = new ucPartnerAdatokViewModel(ucPartnerAdatokViewModel.Partner.CimadatTipus.NemMeghatarozott,
                ucPartnerAdatokViewModel.Uzemmod.UjCimRogzites,
                KivalasztottCimadatok[0].Partner, null, true, true, false, false);

            if (ReloadPartnerAdatokControl != null)
            {
                ReloadPartnerAdatokControl(partnerAdatokData);
            }
            PartnerAdatokDataContext = partnerAdatokData;
            PartnerAdatokDataContext.PartnerChanged += PartnerAdatokView_OnPartnerChanged;
            AktualisAllapot = Allapot.UjCimadatRogzites;
        }

        /// <summary>
        /// Same order as UjCimSelectedEventHandler, but here both the first selected address and
        /// its partner are passed for editing in Modositas mode.
        /// </summary>
        private void ModositasSelectedEventHandler(object sender, EventArgs e)
        {
            if (!KivalasztottTetelekLeteznekMeg())
            {
                return;
            }

            if (!App.Current.TryAquireLock(_partnerLock))
            {
                return;
            }

            ucPartnerAdatokViewModel partnerAdatokData = new ucPartnerAdatokViewModel(ucPartnerAdatokViewModel.Partner.CimadatTipus.NemMeghatarozott,
                ucPartnerAdatokViewModel.Uzemmod.Modositas,
                KivalasztottCimadatok[0].Partner, KivalasztottCimadatok[0], true, true, false, false);

            if (ReloadPartnerAdatokControl != null)
            {
                ReloadPartnerAdatokControl(partnerAdatokData);
            }
            PartnerAdatokDataContext = partnerAdatokData;
            PartnerAdatokDataContext.PartnerChanged += PartnerAdatokView_OnPartnerChanged;
            AktualisAllapot = Allapot.Modositas;
        }

        /// <summary>
        /// The lock is taken and the state set to CimadatTorles before the confirmation opens;
        /// CimTorlesAnswerProcess ends the operation.
        /// </summary>
        private void CimTorlesSelectedEventHandler(object sender, EventArgs e)
        {
            if (!App.Current.TryAquireLock(_partnerLock))
            {
                return;
            }
            AktualisAllapot = Allapot.CimadatTorles;
            DialogParameters dp = new DialogParameters();
            dp.Content = Lokalizacio.Instance.GetUIString("BiztosanTorliACimet");
            dp.CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM");
            dp.OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN");
            dp.Header = Lokalizacio.Instance.GetUIString("KERDES");
            App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Confirm, CimTorlesAnswerProcess);
        }

        /// <summary>
        /// Opens the export/import sub-view. Visszalepes leads back to browsing and releases the
        /// lock, while finishing the import parameters keeps the lock and starts the check.
        /// </summary>
        private void ExportImportSelectedEventHandler(object sender, EventArgs e)
        {
            if (!App.Current.TryAquireLock(_partnerLock))
            {
                return;
            }

            PartnerExpImpTileViewModelDataContext = new ucPartnerExpImpTileViewModel();
            PartnerExpImpTileViewModelDataContext.Visszalepes += PartnerExpImpDataContext_OnVisszalepes;
            PartnerExpImpTileViewModelDataContext.ImportalasParameterekOsszeallitasaMegtortent += PartnerExpImpTileViewModelDataContext_ImportalasParameterekOsszeallitasaMegtortent_EventHandler;
            AktualisAllapot = Allapot.ExportImport;
        }

        /// <summary>
        /// Dialog callback for address deletion. It re-validates the selection against fresh data,
        /// deletes all selected addresses on Yes, reloads and clears the selection. On both Yes and
        /// No it returns to Bongeszes, which releases the lock.
        /// </summary>
        public void CimTorlesAnswerProcess(WindowClosedEventArgs result)
        {
            if (!KivalasztottTetelekLeteznekMeg())
            {
                return;
            }
            if (result.DialogResult == true)
            {
                PartnerAdatokManager.DeleteCimekEntities(KivalasztottCimadatok.ToList<CimekEntity>());
                Cimadatok = PartnerAdatokManager.Cimadatok(true);
                SetKivalasztottCimadatok(null);
            }
            AktualisAllapot = Allapot.Bongeszes;
        }

        /// <summary>
        /// Reloads Cimadatok and looks up each selected address by Id. If any is gone, it shows an
        /// alert and returns false. The selection must not be null, and an empty selection passes.
        /// </summary>
        private bool KivalasztottTetelekLeteznekMeg()
        {
            // This reload also refreshes the grid the user sees, on every call.
            Cimadatok = PartnerAdatokManager.Cimadatok(true);
            if (KivalasztottCimadatok.FirstOrDefault((kc) => PartnerAdatokManager.GetCim(kc.Id) == null) != null)
            {
                DialogParameters dp = new DialogParameters()
                {
                    Content = Lokalizacio.Instance.GetUIString("BiztosanTorliACimet"),
                    CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                    OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                    Header = Lokalizacio.Instance.GetUIString("KERDES")
                };
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, (WindowClosedEventArgs s) => { });
                return false;
            }

            return true;
        }

        /// <summary>
        /// Cancelling an import-row edit goes back to reviewing rows; from any other state it goes
        /// back to browsing. In both cases the lock is released if held.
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
            if (_partnerLock.isLocked())
            {
                _partnerLock.release();
            }
        }

        /// <summary>
        /// Only asks for confirmation; ImportalasCimTorlesAnswerProcess removes the selected import
        /// rows on Yes.
        /// </summary>
        private void PartnerImportPartnerTorlesSelectedEventHandler(object sender, EventArgs e)
        {
            DialogParameters dp = new DialogParameters()
            {
                Content = Lokalizacio.Instance.GetUIString("BiztosanTorliABeimportalandoCimet"),
                CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN")
            };
            App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Confirm, ImportalasCimTorlesAnswerProcess);
        }

        /// <summary>
        /// With rows flagged Hibas the user must confirm, and the dialog callback starts the save
        /// itself. Without flagged rows, or with an empty set, saving starts at once.
        /// ImportalandoPartnerekEllenorzeseCompleted also reaches this handler when no row had
        /// errors.
        /// </summary>
        private void PartnerImportMentesSelectedEventHandler(object sender, EventArgs e)
        {
            if (ImportalandoPartnerTetelek != null)
            {
                if (ImportalandoPartnerTetelek.Any(t => t.Hibas))
                {
                    bool userChoice = false;
                    DialogParameters dp = new DialogParameters()
                    {
                        Content = Lokalizacio.Instance.GetUIString("ImportbanVanHibaEnnekEllenereMentsunk"),
                        CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                        OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN")
                    };
                    App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Confirm, (WindowClosedEventArgs a) =>
                    {
                        userChoice = a.DialogResult != null && a.DialogResult == true;
                        if (userChoice)
                            ImportalasMentesHibasakIsVoltakAnswerProcess(a);
                    });
                    // If ShowWindow returns before the callback runs, userChoice is still false
                    // and the handler exits, leaving the saving to the callback. The switch to
                    // Bongeszes happens only if the callback already ran with Yes.
                    if (!userChoice)
                    {
                        return;
                    }
                    AktualisAllapot = Allapot.Bongeszes;
                    return;
                }
            }
            ImportaltAdatokMentese();
        }

        /// <summary>
        /// Starts the save on Yes; ImportaltAdatokMentese leaves out the rows flagged Hibas.
        /// </summary>
        public void ImportalasMentesHibasakIsVoltakAnswerProcess(WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
            {
                ImportaltAdatokMentese();
            }
        }

        private List<PartnerImportItemPOCO> _importBgPartnerTetelek; // a background worker működtetéséhez POCO-kat vezettem be

        /// <summary>
        /// Copies only rows not flagged Hibas into POCOs, so 10 rows with 2 flagged save 8. The
        /// busy flag and header are set first, the save runs on a new BackgroundWorker, and
        /// ImportalandoPartnerekMentese_Completed ends the import on every outcome.
        /// </summary>
        private void ImportaltAdatokMentese()
        {
            _importBgPartnerTetelek = new List<PartnerImportItemPOCO>();
            foreach (PartnerImportItem poi in ImportalandoPartnerTetelek)
            {
                if (!poi.Hibas)
                {
                    _importBgPartnerTetelek.Add(poi.GetPOCO());
                }
            }

            Homokora = true;
            ProgressHeader = "Mentés folyamatban...";
            ImportalandoPartnerekEllenorzeseWorker = new BackgroundWorker();
            ImportalandoPartnerekEllenorzeseWorker.DoWork += ImportalandoPartnerekMentese_DoWork;
            ImportalandoPartnerekEllenorzeseWorker.RunWorkerCompleted += ImportalandoPartnerekMentese_Completed;
            // workerre megy
            ImportalandoPartnerekEllenorzeseWorker.RunWorkerAsync();

        }

        /// <summary>
        /// Runs off the UI thread and uses only the POCO list and PartnerAdatokManager. An empty
        /// list saves nothing but still leads to the completion handler. An exception here reaches
        /// the completion handler as e.Error.
        /// </summary>
        private void ImportalandoPartnerekMentese_DoWork(object sender, DoWorkEventArgs e)
        {
            if (_importBgPartnerTetelek != null && _importBgPartnerTetelek.Count > 0)
            {
                PartnerAdatokManager.ImportPartnerekEsCimek(_importBgPartnerTetelek);
            }
        }

        /// <summary>
        /// Runs on the UI thread when the worker was started from it. On error, the message is
        /// shown and the file flag cleared. On both outcomes, the grid reloads, the state returns
        /// to Bongeszes (releasing the lock), the busy flag clears, the chain entry closes and all
        /// import memory is freed.
        /// </summary>
        private void ImportalandoPartnerekMentese_Completed(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                // nem töröljük a régi adatfájlt, mert a mentés nem sikerült
                RegiAdatotMigralasaSzukseges = false;
                ImportalandoPartnerTetelekMegsemVisibility = Visibility.Visible;
                DialogParameters dp = new DialogParameters();
                dp.Header = Lokalizacio.Instance.GetUIString("ERROR");
                dp.Content = e.Error.Message;
                MainWindow.Alert(dp);
            }
            _importBgPartnerTetelek = null;
            // Reloaded after both success and failure, so the grid shows what the database now
            // holds.
            Cimadatok = PartnerAdatokManager.Cimadatok(true);
            AktualisAllapot = Allapot.Bongeszes;
            Homokora = false;
            // Deletes the startup CSV only if the flag is still set, which after an error it no
            // longer is.
            RegiAdatokMigralasaLezarult();
            ImportMemoryClean();
        }

        /// <summary>
        /// Resets all import state: the rows registered in PartnerEllenorzes, the lock, both row
        /// lists, the counter, the header, the review view and the error label. Because
        /// ImportalandoPartnerTetelek is null again, the next check reads its file from disk.
        /// </summary>
        private void ImportMemoryClean()
        {
            Logic.PartnerEllenorzes.ImportalandoPartnerekClear();
            if (_partnerLock.isLocked())
            {
                _partnerLock.release();
            }

            ImportalandoPartnerTetelek = null;
            _importBgPartnerTetelek = null;
            _importBgEllenorzottDarab = 0;
            SetValue(ImportalandoPartnerTetelekFejlecProperty, Lokalizacio.Instance.GetUIString("PARTNERIMPORTTITLE"));
            ImportalandoPartnerTetelekCVS = null;
            SetValue(HibaLabelTextProperty, string.Empty);
        }

        /// <summary>
        /// Dialog callback for deleting the selected import rows; No does nothing.
        /// </summary>
        public void ImportalasCimTorlesAnswerProcess(WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
            {
                App.Current.IsBusy = true;
                App.Current.IsBusyText = Lokalizacio.Instance.GetUIString("Torles");
                // The empty Invoke at Background priority blocks until the dispatcher has handled
                // the queued higher-priority work, such as rendering, so the busy overlay shows
                // before the synchronous work below.
                App.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, new Action(() => { }));

                // A PartnerEllenorzesben benne van a logika.
                Logic.PartnerEllenorzes.ImportValtozasokAtvezetese(new ImportPartnerValtozasAtvezeto(null, KivalasztottImportTetelek));
                // The rows are rebuilt without the selected ones, e.g. 50 rows with 3 selected
                // leave 47. The view's Source is pointed at the new collection because the old one
                // is left unchanged.
                ImportalandoPartnerTetelek = new ObservableCollection<PartnerImportItem>(ImportalandoPartnerTetelek.Where(p => !KivalasztottImportTetelek.Contains(p)));
                ImportalandoPartnerTetelekCVS.Source = ImportalandoPartnerTetelek;

                // Only rows still flagged Hibas are re-checked; rows already OK keep their status.
                ImportTetelekUjraellenorzese(ImportalandoPartnerTetelek.Where(p => p.Hibas));
                AktualisAllapot = Allapot.ImportalandoPartnerekBongeszese;
                // Updates the error-count label and switches to ImportalandoPartnerekBongeszese
                // through SetValue.
                refreshImportHibasTetelekSzama();
                ImportalandoPartnerTetelekCVS.View.Refresh();
                App.Current.IsBusy = false;
                App.Current.IsBusyText = Lokalizacio.Instance.GetUIString("BETOLTES");
                // Selects the first remaining flagged row after a short delay.
                PozicionaljAzElsoHibasra();
            }
        }

        /// <summary>
        /// Opens the edit view for import row [0] in ImportPartnerModositas mode without taking
        /// _partnerLock. KivalasztottImportTetelek must hold at least one row.
        /// </summary>
        private void PartnerImportPartnerModositasSelectedEventHandler(object sender, EventArgs e)
        {
            ucPartnerAdatokViewModel partnerAdatokData = new ucPartnerAdatokViewModel(ucPartnerAdatokViewModel.Partner.CimadatTipus.NemMeghatarozott,
                ucPartnerAdatokViewModel.Uzemmod.ImportPartnerModositas,
                KivalasztottImportTetelek[0].Partner(), KivalasztottImportTetelek[0].Cimadat(), true, true, false, false);

            if (ReloadPartnerAdatokControl != null)
            {
                ReloadPartnerAdatokControl(partnerAdatokData);
            }
            PartnerAdatokDataContext = partnerAdatokData;
            PartnerAdatokDataContext.PartnerChanged += PartnerAdatokView_OnPartnerChanged;
            AktualisAllapot = Allapot.PartnerImportPartnerAdatModositas;
            // Raised after the subscription above, so PartnerAdatokView_OnPartnerChanged runs at
            // once with the starting data, before the user changes anything.
            PartnerAdatokDataContext.RaiseEvent_PartnerChanged();
        }

        /// <summary>
        /// Cancelling the review ends the import: the state returns to browsing, the chain entry is
        /// closed (deleting the startup file if still flagged), and all import memory is cleared.
        /// </summary>
        private void ImportMegsemSelectedEventHandler(object sender, EventArgs e)
        {
            AktualisAllapot = Allapot.Bongeszes;
            RegiAdatokMigralasaLezarult();
            ImportMemoryClean();
        }

        /// <summary>
        /// Writes the edited values back to import row [0]. Each partner field is compared with a
        /// snapshot. When it changed, every row whose name, email, phone, Ugyfeladat1 and
        /// Ugyfeladat2 all match the snapshot gets the new value too, and the snapshot is updated
        /// so the next field matches on it. Address fields go to row [0] only. The touched rows go
        /// to PartnerEllenorzes as modified, then they and every flagged row are re-checked.
        /// </summary>
        private void ImportalandoPartnerAdatModositasa()
        {
            HashSet<PartnerImportItem> hasonloPartnerAdatokTetelek = new HashSet<PartnerImportItem>();
            // GetCopy keeps the values from before the edit while row [0] is overwritten field by
            // field.
            PartnerImportItem eredeti = KivalasztottImportTetelek[0].GetCopy();
            KivalasztottImportTetelek[0].PartnerNev = PartnerEntity.Nev;
            // Example: rows 4 and 9 both hold name A and email x. Renaming row 4 to B sets row 4
            // first. The loop then finds row 9 by the unchanged snapshot (A, x) and renames it
            // too. The snapshot name becomes B, so the email step can still match row 9.
            if (KivalasztottImportTetelek[0].PartnerNev != eredeti.PartnerNev)
            {
                foreach (PartnerImportItem pit in ImportalandoPartnerTetelek)
                {
                    if (pit.PartnerNev == eredeti.PartnerNev && pit.Email == eredeti.Email &&
                        pit.Telefonszam == eredeti.Telefonszam && pit.Ugyfeladat1 == eredeti.Ugyfeladat1 &&
                        pit.Ugyfeladat2 == eredeti.Ugyfeladat2)
                    {
                        pit.PartnerNev = KivalasztottImportTetelek[0].PartnerNev;
                        hasonloPartnerAdatokTetelek.Add(pit);
                    }
                }
                eredeti.PartnerNev = KivalasztottImportTetelek[0].PartnerNev;
            }
            KivalasztottImportTetelek[0].Email = PartnerEntity.Email;
            if (KivalasztottImportTetelek[0].Email != eredeti.Email)
            {
                foreach (PartnerImportItem pit in ImportalandoPartnerTetelek)
                {
                    if (pit.PartnerNev == eredeti.PartnerNev && pit.Email == eredeti.Email &&
                        pit.Telefonszam == eredeti.Telefonszam && pit.Ugyfeladat1 == eredeti.Ugyfeladat1 &&
                        pit.Ugyfeladat2 == eredeti.Ugyfeladat2)
                    {
                        pit.Email = KivalasztottImportTetelek[0].Email;
                        hasonloPartnerAdatokTetelek.Add(pit);
                    }
                }
                eredeti.Email = KivalasztottImportTetelek[0].Email;
            }
            KivalasztottImportTetelek[0].Telefonszam = PartnerEntity.Telefonszam;
            if (KivalasztottImportTetelek[0].Telefonszam != eredeti.Telefonszam)
            {
                foreach (PartnerImportItem pit in ImportalandoPartnerTetelek)
                {
                    if (pit.PartnerNev == eredeti.PartnerNev && pit.Email == eredeti.Email &&
                        pit.Telefonszam == eredeti.Telefonszam && pit.Ugyfeladat1 == eredeti.Ugyfeladat1 &&
                        pit.Ugyfeladat2 == eredeti.Ugyfeladat2)
                    {
                        pit.Telefonszam = KivalasztottImportTetelek[0].Telefonszam;
                        hasonloPartnerAdatokTetelek.Add(pit);
                    }
                }
                eredeti.Telefonszam = KivalasztottImportTetelek[0].Telefonszam;
            }
            KivalasztottImportTetelek[0].Ugyfeladat1 = PartnerEntity.Ugyfeladat1;
            if (KivalasztottImportTetelek[0].Ugyfeladat1 != eredeti.Ugyfeladat1)
            {
                foreach (PartnerImportItem pit in ImportalandoPartnerTetelek)
                {
                    if (pit.PartnerNev == eredeti.PartnerNev && pit.Email == eredeti.Email &&
                        pit.Telefonszam == eredeti.Telefonszam && pit.Ugyfeladat1 == eredeti.Ugyfeladat1 &&
                        pit.Ugyfeladat2 == eredeti.Ugyfeladat2)
                    {
                        pit.Ugyfeladat1 = KivalasztottImportTetelek[0].Ugyfeladat1;
                        hasonloPartnerAdatokTetelek.Add(pit);
                    }
                }
                eredeti.Ugyfeladat1 = KivalasztottImportTetelek[0].Ugyfeladat1;
            }
            KivalasztottImportTetelek[0].Ugyfeladat2 = PartnerEntity.Ugyfeladat2;
            if (KivalasztottImportTetelek[0].Ugyfeladat2 != eredeti.Ugyfeladat2)
            {
                foreach (PartnerImportItem pit in ImportalandoPartnerTetelek)
                {
                    if (pit.PartnerNev == eredeti.PartnerNev && pit.Email == eredeti.Email &&
                        pit.Telefonszam == eredeti.Telefonszam && pit.Ugyfeladat1 == eredeti.Ugyfeladat1 &&
                        pit.Ugyfeladat2 == eredeti.Ugyfeladat2)
                    {
                        pit.Ugyfeladat2 = KivalasztottImportTetelek[0].Ugyfeladat2;
                        hasonloPartnerAdatokTetelek.Add(pit);
                    }
                }
                eredeti.Ugyfeladat2 = KivalasztottImportTetelek[0].Ugyfeladat2;
            }
            // Partnerkod is spread by the same five-field match, not by comparing Partnerkod
            // values.
            KivalasztottImportTetelek[0].Partnerkod = PartnerEntity.PartnerKod;
            if (KivalasztottImportTetelek[0].Partnerkod != eredeti.Partnerkod)
            {
                foreach (PartnerImportItem pit in ImportalandoPartnerTetelek)
                {
                    if (pit.PartnerNev == eredeti.PartnerNev && pit.Email == eredeti.Email &&
                        pit.Telefonszam == eredeti.Telefonszam && pit.Ugyfeladat1 == eredeti.Ugyfeladat1 &&
                        pit.Ugyfeladat2 == eredeti.Ugyfeladat2)
                    {
                        pit.Partnerkod = KivalasztottImportTetelek[0].Partnerkod;
                        hasonloPartnerAdatokTetelek.Add(pit);
                    }
                }
                eredeti.Partnerkod = KivalasztottImportTetelek[0].Partnerkod;
            }

            // Only the selected row receives the address fields; other rows keep their own
            // addresses.
            KivalasztottImportTetelek[0].Iranyitoszam = CimekEntity.Irsz;
            KivalasztottImportTetelek[0].Telepules = CimekEntity.Telepules;
            KivalasztottImportTetelek[0].KozteruletNev = CimekEntity.KozteruletNev;
            KivalasztottImportTetelek[0].KozteruletJelleg = CimekEntity.Jelleg;
            KivalasztottImportTetelek[0].Hazszam = CimekEntity.Hazszam;
            KivalasztottImportTetelek[0].KezbesitesiMod = CimekEntity.KezbesitesiMod;
            KivalasztottImportTetelek[0].TelvoTia = CimekEntity.Megnevezes;
            KivalasztottImportTetelek[0].Megjegyzes = CimekEntity.Megjegyzes;
            // Row [0] is added, so it is reported as modified even when only address fields
            // changed.
            hasonloPartnerAdatokTetelek.Add(KivalasztottImportTetelek[0]);

            // A PartnerEllenorzesben benne van a logika.
            Logic.PartnerEllenorzes.ImportValtozasokAtvezetese(new ImportPartnerValtozasAtvezeto(hasonloPartnerAdatokTetelek, null));

            // Every row still flagged is added too, so 3 edited rows plus 5 other flagged rows are
            // re-checked as 8.
            foreach (PartnerImportItem pit in ImportalandoPartnerTetelek)
            {
                if (pit.Hibas)
                {
                    hasonloPartnerAdatokTetelek.Add(pit);
                }
            }
            ImportTetelekUjraellenorzese(hasonloPartnerAdatokTetelek);
            refreshImportHibasTetelekSzama();
            ImportalandoPartnerTetelekCVS.View.Refresh();

            PozicionaljAzElsoHibasra();
        }

        /// <summary>
        /// Validates each row through its POCO and writes back a corrected settlement or street
        /// type only when the check returned a non-empty one. It then copies the POCO's error keys
        /// back to the row.
        /// </summary>
        private void ImportTetelekUjraellenorzese(IEnumerable<PartnerImportItem> tetelek)
        {
            foreach (PartnerImportItem pit in tetelek)
            {
                string javitottTelepules = ""; string javitottKozteruletJelleg = "";
                PartnerImportItemPOCO importItem = pit.GetPOCO();
                PartnerImportItemPOCOEllenorzes(importItem, out javitottTelepules, out javitottKozteruletJelleg);

                if (javitottTelepules != "")
                {
                    pit.Telepules = javitottTelepules;
                }

                if (javitottKozteruletJelleg != "")
                {
                    pit.KozteruletJelleg = javitottKozteruletJelleg;
                }

                pit.CopyErrorsFromPoco(importItem);
            }
        }

        /// <summary>
        /// Waits 250 ms on a pool thread, then on the captured synchronization context finds the
        /// first flagged row in the review view. It raises MoveToPostionEvent for that row and
        /// makes it the only selected import row. The context is captured when this method is
        /// called, so the call must come from the UI thread.
        /// </summary>
        private void PozicionaljAzElsoHibasra()
        {
            System.Threading.Tasks.Task.Factory.StartNew(() => System.Threading.Thread.Sleep(250)).
                ContinueWith((t) =>
                {
                    PartnerImportItem elsoHibas = ImportalandoPartnerTetelekCVS.View.SourceCollection.OfType<PartnerImportItem>().FirstOrDefault(i => i.Hibas);
                    if (elsoHibas != null)
                    {
                        MoveToPostionEvent(this, new MoveToPostionEventArgs(elsoHibas));
                        SetKivalasztottImportalandoCimadatok(new ObservableCollection<object>() { elsoHibas });
                    }
                }, System.Threading.Tasks.TaskScheduler.FromCurrentSynchronizationContext());
        }

        /// <summary>
        /// Saves according to the current state. Import-row editing returns early without a reload.
        /// The other saving states end in Bongeszes, which releases the lock. All remaining paths,
        /// unlisted states included, finish with an asynchronous grid reload.
        /// </summary>
        private void MentesSelectedEventHandler(object sender, EventArgs e)
        {
            switch (AktualisAllapot)
            {
                case Allapot.PartnerImportPartnerAdatModositas:
                    ImportalandoPartnerAdatModositasa();
                    return;
                case Allapot.Modositas:
                    // The stored Alapbeallitasok supply Ugyfeladat1 and Ugyfeladat2, passed along
                    // with the edited partner and address.
                    Alapbeallitasok ab = new BeallitasokManager().GetAlapbeallitasok();
                    PartnerAdatokManager.UpdatePartnerEsCimadat(PartnerEntity, CimekEntity, ab.Ugyfeladat1, ab.Ugyfeladat2);
                    AktualisAllapot = Allapot.Bongeszes;
                    break;
                case Allapot.CimadatTorles:
                    AktualisAllapot = Allapot.Bongeszes;
                    break;
                case Allapot.PartnerTorles:
                    AktualisAllapot = Allapot.Bongeszes;
                    break;
                case Allapot.UjCimadatRogzites:
                    // The new address is bound to the partner's Id before it is saved, and then
                    // the partner itself is updated.
                    CimekEntity.PartnerId = PartnerEntity.Id;
                    PartnerAdatokManager.SaveCimadat(CimekEntity, false);
                    PartnerAdatokManager.UpdatePartner(PartnerEntity);
                    AktualisAllapot = Allapot.Bongeszes;
                    break;
                case Allapot.UjPartnerRogzites:
                    PartnerAdatokManager.SavePartnerEsCimadat(PartnerEntity, CimekEntity, false, true, true, true);
                    AktualisAllapot = Allapot.Bongeszes;
                    break;
                default:
                    break;
            }
            ReloadCimadatok();
        }

        /// <summary>
        /// Loads addresses from a new UnitOfWorkLocalDb on a pool thread and assigns them on the UI
        /// thread. The first selected address, captured beforehand, is restored as the only
        /// selection once the list is replaced; it is the same object as before. Must be called on
        /// the UI thread so the continuation is scheduled there.
        /// </summary>
        public void ReloadCimadatok()
        {
                var kivalasztottCimadatOriginal = ((KivalasztottCimadatok != null &&
                    KivalasztottCimadatok.Count > 0) ? KivalasztottCimadatok[0] : null);

            App.Current.IsBusy = true;
            System.Threading.Tasks.Task.Factory.StartNew(() => new UnitOfWorkLocalDb().PartnerRepo.Cimadatok()).
                ContinueWith((res) =>
                {
                    App.Current.IsBusy = false;
                    Cimadatok = res.Result;
                    if (kivalasztottCimadatOriginal != null)
                    {
                        KivalasztottCimadatok = new ObservableCollection<CimekEntity>();
                        KivalasztottCimadatok.Add(kivalasztottCimadatOriginal);
                    }
                }, System.Threading.Tasks.TaskScheduler.FromCurrentSynchronizationContext());

           // Blocks until the dispatcher reaches Background priority, so the IsBusy change renders
           // first. It does not wait for the load, which may still be running when this method
           // returns.
           App.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, new Action(() => { }));
        }

        #region PartnerAdatokView eseménykezelője

        /// <summary>
        /// A null Partner marks the edit as invalid and clears both entities. Otherwise the partner
        /// and its KivalasztottCim become the values that Mentes saves.
        /// </summary>
        private void PartnerAdatokView_OnPartnerChanged(object source, ucPartnerAdatokViewModel.PartnerChangedEventArgs e)
        {
            if (e.Partner != null)
            {
                PartnerEntity = e.Partner.GetPartnerEntity();
                CimekEntity = e.Partner.KivalasztottCim;
                ErvenyesPartnerEsCimadat = true;
            }
            else
            {
                PartnerEntity = null;
                CimekEntity = null;
                ErvenyesPartnerEsCimadat = false;
            }
        }


        #endregion eseménykezelő

        #region PartnerExpImpDataContext eseménykezelője

        /// <summary>
        /// Back from export/import without importing: unsubscribes, releases the lock and returns
        /// to browsing.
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
        /// The import parameters are ready. Visszalepes is unsubscribed, so leaving the tile can no
        /// longer release the lock through OnVisszalepes. The chosen file's path, type and header
        /// flag then start the check.
        /// </summary>
        private void PartnerExpImpTileViewModelDataContext_ImportalasParameterekOsszeallitasaMegtortent_EventHandler(object source, ucPartnerTorzsExpImpViewModel.ProcessEndEventArgs e)
        {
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

        #endregion eseménykezelő

        #region Partner import kezelés

        private delegate void UpdateProgressBarDelegate(DependencyProperty dp, object value);
        /// <summary>
        /// Validates one POCO. Its error keys are reset and it is copied into new PartnerEntity and
        /// CimekEntity objects. The partner is checked first and the address only if the partner
        /// passed, so at most one key is added. ImportStatusz becomes OK with no keys and FALSE
        /// otherwise. Corrections come only from the address check and stay empty if it did not
        /// run.
        /// </summary>
        public void PartnerImportItemPOCOEllenorzes(PartnerImportItemPOCO importItem, out string javitottTelepules, out string javitottKozteruletJelleg)
        {
            javitottTelepules = "";
            javitottKozteruletJelleg = "";

            importItem.ImportErrorKeys = new List<string>();
            PartnerEntity newPartner = new PartnerEntity();
            CimekEntity newAddress = new CimekEntity();
            importItem.AdjustPartner(newPartner);
            importItem.AdjustCimadat(newAddress);
            if (!PartnerEllenorzes.ErvenyesPartnerAdat(newPartner, Logic.PartnerEllenorzes.EllenorzesTipus.PartnerModositas, 150))
            {
                importItem.ImportErrorKeys.Add("ErvenytelenPartnerAdat");
            }
            else
            {
                if (!PartnerEllenorzes.ErvenyesCimadat(newAddress, out javitottTelepules, out javitottKozteruletJelleg))
                {
                    importItem.ImportErrorKeys.Add("ErvenytelenCimAdat");
                }
            }
            importItem.ImportStatusz = importItem.ImportErrorKeys.Count == 0 ? "OK" : "FALSE";
        }

        /// <summary>
        /// Runs on Parallel.ForEach threads, changing only its own POCO and the shared counter,
        /// which uses Interlocked.Increment. The progress bar is set through Dispatcher.Invoke only
        /// when the counter read back is a multiple of 3, so with 10 rows the last value shown is
        /// 9.
        /// </summary>
        public void ImportalandoPartnerEllenorzes(PartnerImportItemPOCO importItem)
        {
            string javitottTelepules = "";
            string javitottKozteruletJelleg = "";
            PartnerImportItemPOCOEllenorzes(importItem, out javitottTelepules, out javitottKozteruletJelleg);

            if (javitottTelepules != "")
                importItem.Telepules = javitottTelepules;
            if (javitottKozteruletJelleg != "")
                importItem.KozteruletJelleg = javitottKozteruletJelleg;

            Interlocked.Increment(ref _importBgEllenorzottDarab);
            if (_importBgEllenorzottDarab % 3 == 0)
            {
                this.Dispatcher.Invoke(new Action(() => { PartnerImportProgressBarValue = _importBgEllenorzottDarab; }));
            }
        }

        /// <summary>
        /// On error, the file flag is cleared, the message is shown and everything is reset.
        /// Otherwise the POCOs become review rows and a new view source is bound. With no flagged
        /// rows, saving starts immediately; otherwise the error count is shown and the first
        /// flagged row is selected.
        /// </summary>
        private void ImportalandoPartnerekEllenorzeseCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                // nem töröljük a régi adatfájlt, hátha legközelebb működik majd a beolvasás
                RegiAdatotMigralasaSzukseges = false;
                ImportalandoPartnerTetelekMegsemVisibility = Visibility.Visible;
                DialogParameters dp = new DialogParameters();
                dp.Header = Lokalizacio.Instance.GetUIString("ERROR");
                dp.Content = e.Error.Message;
                MainWindow.Alert(dp);
                AktualisAllapot = Allapot.Bongeszes;
                RegiAdatokMigralasaLezarult();
                ImportMemoryClean();
                return;
            }
            bool vanHibasImportTetel = false;
            ImportalandoPartnerTetelek = new ObservableCollection<PartnerImportItem>();
            // A row counts as erroneous here by its ImportErrorKeys list, which
            // PartnerImportItemPOCOEllenorzes filled.
            foreach (PartnerImportItemPOCO poco in _importBgPartnerTetelek)
            {
                if (poco.ImportErrorKeys != null && poco.ImportErrorKeys.Count > 0)
                    vanHibasImportTetel = true;
                ImportalandoPartnerTetelek.Add(PartnerImportItem.FromPOCO(poco));
            }
            // The POCO list is replaced by an empty one; from here on the review rows carry the
            // data.
            _importBgPartnerTetelek = new List<PartnerImportItemPOCO>();
            ImportalandoPartnerTetelekCVS = new CollectionViewSource { Source = ImportalandoPartnerTetelek };
            // For the startup CSV, Megsem stays hidden while there are rows to review and becomes
            // visible only for an empty result.
            if (RegiAdatotMigralasaSzukseges)
            {
                ImportalandoPartnerTetelekMegsemVisibility = ImportalandoPartnerTetelek.Count > 0 ? Visibility.Hidden : Visibility.Visible;
            }

            if (!vanHibasImportTetel)
            {
                // Without errors the review is skipped, and saving starts through the same handler
                // the save command uses.
                OnPartnerImportMentesSelected();
            }
            else
            {
                refreshImportHibasTetelekSzama();
                PozicionaljAzElsoHibasra();
            }
        }

        /// <summary>
        /// Writes the localized count of flagged rows into the label, e.g. 3 flagged rows out of 20
        /// pass 3 to the format string; with no rows held the label is empty. It sets the state
        /// through SetValue, bypassing the AktualisAllapot setter.
        /// </summary>
        private void refreshImportHibasTetelekSzama()
        {
            SetValue(ucPartnerekViewModel.HibaLabelTextProperty, (ImportalandoPartnerTetelek != null ? String.Format(Lokalizacio.Instance.GetUIString("PARTNERIMPORT_HIBAS_TETELEK"), ImportalandoPartnerTetelek.Where(p => p.Hibas).Count()) : String.Empty));
            SetValue(ucPartnerekViewModel.AktualisAllapotProperty, Allapot.ImportalandoPartnerekBongeszese);
        }

        /// <summary>
        /// Resets progress and rebuilds the POCO list from any existing review rows, so those rows
        /// are re-checked instead of the file being read again. It then starts the check worker,
        /// whose completion handler takes over.
        /// </summary>
        private void ImportalandoPartnerekEllenorzese()
        {
            AktualisAllapot = Allapot.ImportalandoPartnerekEllenorzese;
            PartnerImportProgressBarValue = 0;
            _importBgEllenorzottDarab = 0;
            _importBgPartnerTetelek = new List<PartnerImportItemPOCO>();
            if (ImportalandoPartnerTetelek != null && ImportalandoPartnerTetelek.Count > 0)
            {
                foreach (PartnerImportItem poi in ImportalandoPartnerTetelek)
                {
                    _importBgPartnerTetelek.Add(poi.GetPOCO());
                }
            }
            ImportalandoPartnerekEllenorzeseWorker = new BackgroundWorker();
            ImportalandoPartnerekEllenorzeseWorker.DoWork += ImportalandoPartnerekEllenorzese_DoWork;
            ImportalandoPartnerekEllenorzeseWorker.RunWorkerCompleted += ImportalandoPartnerekEllenorzeseCompleted;
            ImportalandoPartnerekEllenorzeseWorker.RunWorkerAsync();
        }

        private void ImportalandoPartnerekEllenorzese_DoWork(object sender, DoWorkEventArgs e)
        {

            // With no file chosen the POCO list stays empty, so the completion finds no rows and
            // starts an empty save that ends the import.
            if (!ImportalandoFajl.HasValue)
            {
                return;
            }

            // The file is read only when no review rows exist; otherwise the POCOs built in
            // ImportalandoPartnerekEllenorzese are checked.
            if (ImportalandoPartnerTetelek == null)
            {
                LoadPartnerImportFile(ImportalandoFajl.Value.Path, ImportalandoFajl.Value.FileTipus, ImportalandoFajl.Value.VanFejlec);
            }

            // Dependency properties belong to the UI thread, so the maximum is set through
            // Dispatcher.Invoke, which blocks this worker until the value is applied.
            this.Dispatcher.Invoke(new Action(() => { PartnerImportProgressBarMaxValue = _importBgPartnerTetelek.Count; }));
            if (_importBgPartnerTetelek.Count > 0)
            {
                // Every row is registered with PartnerEllenorzes as a partner holding one address
                // before the parallel check starts, so the full set is in place before any row is
                // validated.
                Logic.PartnerEllenorzes.SetImportalandoPartnerek(_importBgPartnerTetelek.Select((ibp) =>
                {
                    PartnerEntity partner = new PartnerEntity();
                    CimekEntity cim = new CimekEntity();
                    ibp.AdjustPartner(partner);
                    ibp.AdjustCimadat(cim);
                    partner.Cimek = new List<CimekEntity>();
                    partner.Cimek.Add(cim);
                    return partner;
                }).ToList());

                // Rows are checked concurrently, in no fixed order.
                Parallel.ForEach(_importBgPartnerTetelek, ImportalandoPartnerEllenorzes);
            }
        }

        private delegate void ImportalandoPartnerEllenorzesDelegate(int PartnerIndex);

        /// <summary>
        /// Normalizes loaded POCOs: an empty KezbesitesiMod becomes "HA",
        /// PartnerAdatokManager.KozelebbiCimadatBontas splits the address, and the street type is
        /// lowercased. A phone number is replaced by its formatted form only when the formatter
        /// reports it valid; otherwise the original text stays.
        /// </summary>
        private void KozelebbiCimekBontasaTelefonszamFormazas()
        {
            if (_importBgPartnerTetelek == null)
            {
                return;
            }
            foreach (PartnerImportItemPOCO pit in _importBgPartnerTetelek)
            {
                if (string.IsNullOrEmpty(pit.KezbesitesiMod))
                {
                    pit.KezbesitesiMod = "HA";
                }

                PartnerAdatokManager.KozelebbiCimadatBontas(pit);

                #region Nagybetűs írásmód törlése ha van

                if (!string.IsNullOrWhiteSpace(pit.KozteruletJelleg))
                {
                    pit.KozteruletJelleg = pit.KozteruletJelleg.ToLower();
                }

                #endregion Nagybetűs írásmód törlése ha van

                #region Telefonszám formázás
                if (!string.IsNullOrEmpty(pit.Telefonszam))
                {
                    Logic.PartnerEllenorzes.FormazottTelefonszam tsz = Logic.PartnerEllenorzes.TelefonszamFormazas(pit.Telefonszam);
                    pit.Telefonszam = tsz.isValid ? tsz.FormazottErtek : tsz.EredetiErtek;
                }
                #endregion Telefonszám formázás

            }
        }

        /// <summary>
        /// Sets ImportalandoPartnerTetelek to an empty collection, and the chosen loader fills
        /// _importBgPartnerTetelek; all loaded rows are normalized afterwards. An unlisted file
        /// type loads nothing. The XML loader ignores VanFejlec.
        /// </summary>
        private void LoadPartnerImportFile(string FilePath, GlobalStatic.KivalaszthatoTipus FileTipus, bool VanFejlec)
        {
            ImportalandoPartnerTetelek = new ObservableCollection<PartnerImportItem>();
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

            KozelebbiCimekBontasaTelefonszamFormazas();
        }

        /// <summary>
        /// Each partner element anywhere in the document becomes one POCO, numbered from 0 in
        /// document order. Missing child elements give empty strings.
        /// </summary>
        private void LoadPartnerImportFile_XML(string FilePath)
        {
            XmlDocument file = new XmlDocument();
            // With XmlResolver set to null, loading does not fetch external resources such as
            // DTDs.
            file.XmlResolver = null;
            // Whitespace is kept here, so values are trimmed in GetXMLNodeValue instead;
            // kozterulet_hsz passes false and keeps its spaces.
            file.PreserveWhitespace = true;
            file.Load(FilePath);

            int i = 0;
            foreach (XmlElement element in file.SelectNodes("//partner"))
            {
                PartnerImportItemPOCO importItem = new PartnerImportItemPOCO
                {
                    Sorszam = i++,
                    PartnerNev = GetXMLNodeValue(element, "nev", true),
                    Telefonszam = GetXMLNodeValue(element, "telefonszam", true),
                    Email = GetXMLNodeValue(element, "email", true),
                    Ugyfeladat1 = GetXMLNodeValue(element, "ugyfeladat_1", true),
                    Ugyfeladat2 = GetXMLNodeValue(element, "ugyfeladat_2", true),
                    Partnerkod = GetXMLNodeValue(element, "partnerkod", true),
                    KezbesitesiMod = GetXMLNodeValue(element, "kezbesitesi_mod", true),
                    Iranyitoszam = GetXMLNodeValue(element, "irsz", true),
                    Cim = GetXMLNodeValue(element, "cim", true),
                    Telepules = GetXMLNodeValue(element, "telepules", true),
                    KozteruletNev = GetXMLNodeValue(element, "kozterulet_nev", true),
                    KozteruletJelleg = GetXMLNodeValue(element, "kozterulet_jelleg", true),
                    Hazszam = GetXMLNodeValue(element, "kozterulet_hsz", false),
                    TelvoTia = GetXMLNodeValue(element, "kezbesito_hely", true),
                    Megjegyzes = GetXMLNodeValue(element, "megjegyzes", true)
                };
                _importBgPartnerTetelek.Add(importItem);
            }
        }

        /// <summary>
        /// Reads all lines with Encoding.Default, strips apostrophes, commas and double quotes from
        /// every line, and splits on semicolons. Column names come from the first line when
        /// VanFejlec is true, and otherwise from the stored import structure. Rows are numbered
        /// from 1. Missing trailing fields become empty strings, and unlisted column names are
        /// ignored.
        /// </summary>
        private void LoadPartnerImportFile_CSV(string FilePath, bool VanFejlec)
        {
            List<string> lines = File.ReadAllLines(FilePath, System.Text.Encoding.Default).ToList();
            List<string> alapFejlec = new List<string>();

            if (VanFejlec)
            {
                // With VanFejlec an empty file has no lines[0]; the exception ends the worker with
                // e.Error.
                foreach (string s in lines[0].Replace("'", "").Replace(",", "").Replace("\"", "").Split(";".ToArray()).ToList())
                {
                    alapFejlec.Add(s);
                }
            }
            else
            {
                using (BeallitasokManager bm = new BeallitasokManager())
                {
                    foreach (string s in bm.GetPartnerImportSzerkezet().SorbarendezettMezok())
                    {
                        alapFejlec.Add(s);
                    }
                }
            }
            // A line is skipped as a header only while isHeader is true and the line contains nev.
            // Reading the first data row sets isHeader to false, so later lines containing nev are
            // kept. Example: nev;irsz followed by A;1234 skips the first line and reads A and
            // 1234.
            bool isHeader = true;
            int i = 1;

            foreach (string line in lines)
            {
                if (line.Contains("nev") && isHeader)
                {

                }
                else
                {

                    PartnerImportItemPOCO partnerImportItem = new PartnerImportItemPOCO();
                    partnerImportItem.Sorszam = i++;
                    // Example: the line "A, B";'1234' becomes A B;1234 and splits into two fields.
                    List<string> list = line.Replace("'", "").Replace(",", "").Replace("\"", "").Split(";".ToArray()).ToList();
                    for (int j = 0; j < alapFejlec.Count; j++)
                    {
                        string szoveg = "";
                        // A row shorter than the header throws on list[j], and the catch leaves
                        // szoveg empty for that column.
                        try
                        {
                            szoveg = list[j];
                        }
                        catch
                        {

                        }

                        switch (alapFejlec[j])
                        {
                            case "nev":
                                partnerImportItem.PartnerNev = szoveg;
                                break;
                            case "telepules":
                                partnerImportItem.Telepules = szoveg;
                                break;
                            case "kezbesitesi_mod":
                                partnerImportItem.KezbesitesiMod = szoveg;
                                break;
                            case "cim":
                                partnerImportItem.Cim = szoveg;
                                break;
                            case "irsz":
                                partnerImportItem.Iranyitoszam = szoveg;
                                break;
                            case "telefonszam":
                                partnerImportItem.Telefonszam = szoveg;
                                break;
                            case "email":
                                partnerImportItem.Email = szoveg;
                                break;
                            case "ugyfeladat_1":
                                partnerImportItem.Ugyfeladat1 = szoveg;
                                break;
                            case "ugyfeladat_2":
                                partnerImportItem.Ugyfeladat2 = szoveg;
                                break;
                            case "partnerkod":
                                partnerImportItem.Partnerkod = szoveg;
                                break;
                            case "kozterulet_nev":
                                partnerImportItem.KozteruletNev = szoveg;
                                break;
                            case "kozterulet_jelleg":
                                partnerImportItem.KozteruletJelleg = szoveg;
                                break;
                            case "kozterulet_hsz":
                                partnerImportItem.Hazszam = szoveg;
                                break;
                            case "kezbesito_hely":
                                partnerImportItem.TelvoTia = szoveg;
                                break;
                            case "megjegyzes":
                                partnerImportItem.Megjegyzes = szoveg;
                                break;
                        }
                        if (isHeader)
                        {
                            isHeader = false;

                        }
                    }
                    _importBgPartnerTetelek.Add(partnerImportItem);
                }
            }
        }

        /// <summary>
        /// Builds POCOs from a DataTable. With VanFejlec the table's own column names are used;
        /// otherwise the stored structure's field names are applied to the columns by position.
        /// Values are read by column name, so columns whose names are not in the list are ignored
        /// and missing ones give empty strings. Rows are numbered from 1.
        /// </summary>
        private void LoadPartnerImportDataTable(System.Data.DataTable DataTable, bool VanFejlec)
        {
            List<string> alapFejlec = new List<string>();
            if (_importBgPartnerTetelek == null)
            {
                _importBgPartnerTetelek = new List<PartnerImportItemPOCO>();
            }
            if (VanFejlec)
            {
                foreach (System.Data.DataColumn dc in DataTable.Columns)
                {
                    alapFejlec.Add(dc.ColumnName);
                }

            }
            else
            {
                using (BeallitasokManager bm = new BeallitasokManager())
                {
                    PartnerImportSzerkezet sz = bm.GetPartnerImportSzerkezet();
                    int a = 0;
                    foreach (string s in sz.SorbarendezettMezok())
                    {
                        alapFejlec.Add(s);
                        // Empty field names are not applied. A rename fails silently when there
                        // are more field names than columns, or when another column already uses
                        // the name.
                        if (!string.IsNullOrEmpty(s))
                        {
                            try
                            {
                                DataTable.Columns[a].ColumnName = s;
                            }
                            catch
                            {
                            }
                        }
                        a++;
                    }
                }
            }
            int i = 1;
            foreach (System.Data.DataRow dr in DataTable.Rows)
            {
                PartnerImportItemPOCO partnerImportItem = new PartnerImportItemPOCO();
                partnerImportItem.Sorszam = i++;
                for (int j = 0; j < alapFejlec.Count; j++)
                {
                    string szoveg = "";
                    try
                    {
                        // DBNull values become empty strings through ToString; a name that is not
                        // a column throws, and szoveg stays empty.
                        szoveg = dr[alapFejlec[j]].ToString();
                    }
                    catch
                    {

                    }

                    if (j < alapFejlec.Count)
                    {
                        switch (alapFejlec[j])
                        {
                            case "nev":
                                partnerImportItem.PartnerNev = szoveg;
                                break;
                            case "telepules":
                                partnerImportItem.Telepules = szoveg;
                                break;
                            case "kezbesitesi_mod":
                                partnerImportItem.KezbesitesiMod = szoveg;
                                break;
                            case "cim":
                                partnerImportItem.Cim = szoveg;
                                break;
                            case "irsz":
                                partnerImportItem.Iranyitoszam = szoveg;
                                break;
                            case "telefonszam":
                                partnerImportItem.Telefonszam = szoveg;
                                break;
                            case "email":
                                partnerImportItem.Email = szoveg;
                                break;
                            case "ugyfeladat_1":
                                partnerImportItem.Ugyfeladat1 = szoveg;
                                break;
                            case "ugyfeladat_2":
                                partnerImportItem.Ugyfeladat2 = szoveg;
                                break;
                            case "partnerkod":
                                partnerImportItem.Partnerkod = szoveg;
                                break;
                            case "kozterulet_nev":
                                partnerImportItem.KozteruletNev = szoveg;
                                break;
                            case "kozterulet_jelleg":
                                partnerImportItem.KozteruletJelleg = szoveg;
                                break;
                            case "kozterulet_hsz":
                                partnerImportItem.Hazszam = szoveg;
                                break;
                            case "kezbesito_hely":
                                partnerImportItem.TelvoTia = szoveg;
                                break;
                            case "megjegyzes":
                                partnerImportItem.Megjegyzes = szoveg;
                                break;
                        }
                    }
                }
                _importBgPartnerTetelek.Add(partnerImportItem);

            }

        }

        /// <summary>
        /// Reads the schema to list every sheet's TABLE_NAME and uses the first sheet. The header
        /// flag is set before reading, and the connection is closed before the table is converted.
        /// A file with no sheets makes seLengt[0] throw, which ends the worker with e.Error.
        /// </summary>
        private void LoadPartnerImportFile_XLS(string FilePath, bool VanFejlec)
        {
            System.Data.DataTable data;
            ExcelObjektum excel = new ExcelObjektum(FilePath);
            System.Data.DataTable dt = excel.GetSchema();
            string sheetname = "";
            string[] seLengt = new string[dt.Rows.Count];
            int k = 0;
            foreach (var row in dt.Rows)
            {
                sheetname = ((System.Data.DataRow)row)["TABLE_NAME"].ToString();
                seLengt[k] = sheetname;
                k++;
            }
            sheetname = seLengt[0];
            excel.SetHeader(VanFejlec);
            data = excel.ReadTable(sheetname);
            excel.Connection.Close();
            LoadPartnerImportDataTable(data, VanFejlec);
        }
        /// <summary>
        /// Loads the XLSX through ImportHelper with the localized error texts, then converts the
        /// table the same way as the XLS path.
        /// </summary>
        private void LoadPartnerImportFile_XLSX(string FilePath, bool VanFejlec)
        {
            System.Data.DataTable data;
            new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), false).LoadfromXLSX(FilePath, null, out data, ImportHelper.ImportTetelekTipusa.Partner);
            LoadPartnerImportDataTable(data, VanFejlec);
        }

        /// <summary>
        /// Returns the child element's text with CR and LF stripped from both ends, and spaces too
        /// when TrimWhiteSpace is true. A missing child makes SelectSingleNode return null, and the
        /// caught exception yields an empty string.
        /// </summary>
        private string GetXMLNodeValue(XmlElement XMLElement, string NodeName, bool TrimWhiteSpace = true)
        {
            try
            {
                string s = XMLElement.SelectSingleNode(NodeName).InnerText.Trim('\n', '\r');
                return TrimWhiteSpace ? s.Trim(' ') : s;
            }
            catch
            {
                return "";
            }
        }

        /// <summary>
        /// Stored in a nullable field, so an absent value tells the worker that no file was chosen.
        /// </summary>
        private struct ImportFile
        {
            public string Path;
            public GlobalStatic.KivalaszthatoTipus FileTipus;
            public bool VanFejlec;
        }
        #endregion

        /// <summary>
        /// Passed to PartnerEllenorzes.ImportValtozasokAtvezetese to say which registered rows were
        /// modified or deleted, keyed by Sorszam. Either list may be null. Each list must have
        /// distinct Sorszam values, because Dictionary.Add throws on a repeated key.
        /// </summary>
        private class ImportPartnerValtozasAtvezeto : ImportalandoTetelModositas
        {
            private readonly Dictionary<int, PartnerImportItem> _modosultPartnerek;
            private readonly Dictionary<int, PartnerImportItem> _toroltPartnerek;

            public ImportPartnerValtozasAtvezeto(IEnumerable<PartnerImportItem> modosultPartnerek, IEnumerable<PartnerImportItem> toroltPartnerek)
            {
                _modosultPartnerek = new Dictionary<int, PartnerImportItem>();
                _toroltPartnerek = new Dictionary<int, PartnerImportItem>();
                if (modosultPartnerek != null)
                {
                    foreach (var modosult in modosultPartnerek)
                    {
                        _modosultPartnerek.Add(modosult.Sorszam, modosult);
                    }
                }

                if (toroltPartnerek != null)
                {
                    foreach (var torolt in toroltPartnerek)
                    {
                        _toroltPartnerek.Add(torolt.Sorszam, torolt);
                    }
                }
            }

            /// <summary>
            /// If the partner's Sorszam is in the modified set, its partner fields are overwritten
            /// and MODOSULT is returned. If it is in the deleted set, TOROLVE is returned;
            /// otherwise NEM_MODOSULT. The modified set is checked first, so a Sorszam in both sets
            /// counts as modified.
            /// </summary>
            public ImportalandoTetelModositasValtozas ValtozasokAtvezetese(PartnerEntity eredetiPartner)
            {
                if (_modosultPartnerek.ContainsKey(eredetiPartner.Sorszam))
                {
                    Atvezet(_modosultPartnerek[eredetiPartner.Sorszam], eredetiPartner);
                    return ImportalandoTetelModositasValtozas.MODOSULT;
                }
                else if (_toroltPartnerek.ContainsKey(eredetiPartner.Sorszam))
                {
                    return ImportalandoTetelModositasValtozas.TOROLVE;
                }

                return ImportalandoTetelModositasValtozas.NEM_MODOSULT;
            }

            /// <summary>
            /// Copies only the six partner fields; the registered partner's address data stays as
            /// it was.
            /// </summary>
            private void Atvezet(PartnerImportItem miAlapjan, PartnerEntity modositando)
            {
                modositando.Email = miAlapjan.Email;
                modositando.Nev = miAlapjan.PartnerNev;
                modositando.PartnerKod = miAlapjan.Partnerkod;
                modositando.Telefonszam = miAlapjan.Telefonszam;
                modositando.Ugyfeladat1 = miAlapjan.Ugyfeladat1;
                modositando.Ugyfeladat2 = miAlapjan.Ugyfeladat2;
            }
        }
    }
}
