/*
 * Hosts the application's main RadWindow: a tile view whose tiles are opened by click handlers
 * that check agreements, RagszamEllenorzes stock and application locks, plus the window-level
 * services that other layers call into. Dialog requests raised by DialogService.Current and
 * App.Current.SharedDialogService are served here, each showing the static modal adorner while its
 * dialog is open and hiding it afterwards. UpdateManager events, a polling timer and a
 * keyboard-buffer timer drive the busy indicator, alerts and App.OnKeyboardScan. The window size
 * is restored in the constructor and saved in Window_Closing, which also asks for confirmation,
 * may run a backup and shuts the application down.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Imaging;
using System.Windows.Threading;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.Controls;
using Cimiratkitolto.Gui.Services.DialogService;
using DialogService = Cimiratkitolto.Gui.Services.DialogService.DialogService;
using Cimiratkitolto.Gui.View;
using Cimiratkitolto.Gui.View.Nemzetkozi;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using static Cimiratkitolto.Model.Infrastructure;
using Telerik.Windows.Controls;
using Telerik.Windows.Media.Imaging;
using Window = System.Windows.Window;
using Cimiratkitolto.Gui.ViewModel.Nemzetkozi;
using MessageBox = System.Windows.Forms.MessageBox;
using System.Timers;
using System.Configuration;

namespace Cimiratkitolto.Gui
{
    public partial class MainWindow : RadWindow, INotifyPropertyChanged
    {

        #region Variables

        /// <summary>
        /// Fires 60 ms after the last text input (the interval is set in the constructor), at
        /// SystemIdle priority, so a burst of keystrokes reaches App.OnKeyboardScan as one buffer.
        /// </summary>
        private readonly DispatcherTimer _keyboardTimer = new DispatcherTimer(DispatcherPriority.SystemIdle);
        /// <summary>
        /// WinForms timer polled every 1500 ms; it closes the Beallitasok tile when
        /// DisableTileBeallitasok turns true while that tile is maximized.
        /// </summary>
        private readonly System.Windows.Forms.Timer _multiBeallitasokTimer = new System.Windows.Forms.Timer();
        /// <summary>
        /// Collects text input between keyboard timer ticks; keyboardTimer_Tick empties it after
        /// handing it on.
        /// </summary>
        private string _keyboardBuffer = string.Empty;
        private string _aktivTileHeader;
        private bool _engedelyezettMenu;
        private bool _fokepernyoreVisszaGombEnabled;
        /// <summary>
        /// _isLoadGlobal and _isLoadLocal are true while the matching UpdateManager update runs;
        /// each finish handler reads the other flag to decide whether to show the success alert.
        /// </summary>
        private bool _isLoadGlobal;
        private bool _isLoadLocal;
        /// <summary>
        /// Lets the UJ_UGYFELFAJL alert appear at most once for the life of this window.
        /// </summary>
        private bool _needTorzsUpdateMessage = true;
        /// <summary>
        /// Remembers the back-button value while EngedelyezettMenu is false, so it can be restored
        /// when the menu is enabled again.
        /// </summary>
        private bool _origFokepernyoreVisszaGombEnabled;
        /// <summary>
        /// True while the tile view is in its normal layout with the margin rows and columns shown;
        /// RadTileView_TilesStateChanged flips it when a tile is maximized or minimized and when
        /// the tiles are restored.
        /// </summary>
        private bool _stateNormal;
        /// <summary>
        /// Chooses which default header, window style and button texts AdjustDialogparameters
        /// applies.
        /// </summary>
        private enum MyWindowType { Alert, Confirm, Information }
        /// <summary>
        /// Static so the static Alert and Confirm helpers can reach it; until a MainWindow
        /// constructor creates it, SetAdornerVisibility does nothing.
        /// </summary>
        public static ModalAdorner mAdorner;

        #endregion

        #region Public properties

        public bool FokepernyoreVisszaGombEnabled
        {
            get
            {
                return _fokepernyoreVisszaGombEnabled;
            }
            set
            {
                if (_fokepernyoreVisszaGombEnabled != value)
                {
                    _fokepernyoreVisszaGombEnabled = value;
                    // Both the live and the remembered value are written, so a value set here is
                    // also what EngedelyezettMenu restores when the menu is re-enabled.
                    _origFokepernyoreVisszaGombEnabled = value;
                    OnPropertyChanged("FokepernyoreVisszaGombEnabled");
                }
            }
        }

        public bool EngedelyezettMenu
        {
            get
            {
                return _engedelyezettMenu;
            }
            set
            {
                if (_engedelyezettMenu != value)
                {
                    // MyTileView is still null when the constructor sets this property before
                    // InitializeComponent, hence the check. The maximized tile keeps its enabled
                    // state; every other tile gets the new value.
                    if (MyTileView != null && MyTileView.Items != null)
                    {
                        foreach (RadTileViewItem item in MyTileView.Items)
                        {
                            if (item.TileState != TileViewItemState.Maximized)
                            {
                                item.IsEnabled = value;
                            }
                        }
                    }

                    // Re-enabling restores the remembered back-button value; disabling saves the
                    // current one and forces the button off. Example: button true, menu set false,
                    // so remembered true and live false; menu set true again, so live true.
                    if (value)
                    {
                        _fokepernyoreVisszaGombEnabled = _origFokepernyoreVisszaGombEnabled;
                    }
                    else
                    {
                        _origFokepernyoreVisszaGombEnabled = _fokepernyoreVisszaGombEnabled;
                        _fokepernyoreVisszaGombEnabled = false;
                    }

                    _engedelyezettMenu = value;
                    // Only FokepernyoreVisszaGombEnabled is announced, as that is the value the
                    // branch above changes.
                    OnPropertyChanged("FokepernyoreVisszaGombEnabled");
                }
            }
        }
        public string AktivTileHeader
        {
            get { return _aktivTileHeader; }
            set
            {
                _aktivTileHeader = value;
                // Only the text before the first " / " is compared, so the maximized tile's header
                // can carry a changing suffix. Example: value "X / 2" and tile header "X / 1" both
                // compare as "X", and the tile header becomes "X / 2"; a header without " / " is
                // compared whole.
                foreach (RadTileViewItem item in MyTileView.Items)
                {
                    var valueCompare = value.IndexOf(" / ") > -1 ? value.Substring(0, value.IndexOf(" / ")) : value;
                    var tilecompare = item.Header.ToString().IndexOf(" / ") > -1 ? item.Header.ToString().Substring(0, item.Header.ToString().IndexOf(" / ")) : item.Header.ToString();

                    if (item.TileState == TileViewItemState.Maximized && valueCompare == tilecompare)
                    {
                        item.Header = value;
                    }
                }
                OnPropertyChanged("AktivTileHeader");
            }
        }
        public bool IsBusy
        {
            // Reads and writes the busy indicator directly; the setter skips unchanged values and
            // goes through Dispatcher.Invoke so callers on other threads can set it.
            get { return bsIndicator.IsBusy; }
            set
            {
                if (bsIndicator.IsBusy != value)
                {
                    Dispatcher.Invoke(new Action(() =>
                    {
                        bsIndicator.IsBusy = value;
                    }));
                }
            }
        }
        public string IsBusyText
        {
            get { return (string)bsIndicator.BusyContent; }
            set { bsIndicator.BusyContent = value; }
        }
        /// <summary>
        /// Callback for the latest SharedDialogService window request; each request replaces it,
        /// and OnConfirmClosed calls it when that dialog closes. The three properties below hold
        /// the same kind of callback for the open-file, save-file and folder dialogs.
        /// </summary>
        public Action<Telerik.Windows.Controls.WindowClosedEventArgs> ResultAction { get; set; }
        public Action<System.Windows.Forms.OpenFileDialog, System.Windows.Forms.DialogResult> ResultActionOpen { get; set; }
        public Action<System.Windows.Forms.SaveFileDialog, System.Windows.Forms.DialogResult> ResultActionSaveFile { get; set; }
        public Action<System.Windows.Forms.FolderBrowserDialog, System.Windows.Forms.DialogResult> ResultActionFolder { get; set; }

        /// <summary>
        /// Each read opens a new UnitOfWorkLocalDb and queries it: an empty string means there is
        /// no open Feladojegyzek, otherwise the localized NYITOTT_FELADAS text is returned.
        /// RadTileView_TilesStateChanged raises change notifications for both properties so
        /// bindings re-read them.
        /// </summary>
        public string BelfoldiNyitottFeladas
        {
            get { return new UnitOfWorkLocalDb().JegyzekRepo.GetNyitottFeladojegyzek(false) == null ? "" : Lokalizacio.Instance.GetUIString("NYITOTT_FELADAS"); }
        }
        public string NemzetkoziNyitottFeladas
        {
            get { return new UnitOfWorkLocalDb().NemzetkoziJegyzekRepo.GetNyitottFeladojegyzek(false) == null ? "" : Lokalizacio.Instance.GetUIString("NYITOTT_FELADAS"); }
        }
        #endregion

        #region Constructors

        public MainWindow()
        {
            // EngedelyezettMenu is set before InitializeComponent, when no tiles exist yet, so
            // only its field values take effect here.
            EngedelyezettMenu = true;
            FokepernyoreVisszaGombEnabled = false;
            InitializeComponent();

            // Shows the window and sets up its taskbar entry before the saved size is applied.
            ShowInTaskbar(this);
            SetAblakMeret();
            this.ShouldActivateOnShow();
            this.ShouldFocusOnActivate();

            // The adorner goes on bsIndicator's adorner layer, which exists only after
            // InitializeComponent; it starts collapsed, and the dialog helpers toggle it.
            mAdorner = new ModalAdorner(bsIndicator);
            mAdorner.Visibility = Visibility.Collapsed;
            AdornerLayer.GetAdornerLayer(bsIndicator).Add(mAdorner);

            // Setting AktivTileHeader walks MyTileView.Items, so it has to come after
            // InitializeComponent.
            AktivTileHeader = "";
            _stateNormal = true;
            ucEmailPici.DataContext = App.Current.EmailManager;

            App.Current.SharedDialogService.ShowWindowRequest += SharedDialogService_ShowWindowRequest;
            App.Current.SharedDialogService.ShowOpenDialogRequest += SharedDialogService_ShowOpenDialogRequest;
            App.Current.SharedDialogService.ShowSaveFileDialogRequest += SharedDialogService_ShowSaveFileDialogRequest;
            App.Current.SharedDialogService.ShowFolderDialogRequest += SharedDialogService_ShowFolderDialogRequest;
            // Keyboard buffering: every text input restarts the 60 ms timer, see
            // MainWindow_Textinput and keyboardTimer_Tick.
            PreviewTextInput += MainWindow_Textinput;
            _keyboardTimer.Tick += keyboardTimer_Tick;
            _keyboardTimer.Interval = TimeSpan.FromMilliseconds(60);

            DialogService.Current.OpenFileDialogRequested += Current_OpenFileDialogRequested;
            DialogService.Current.SaveFileDialogRequested += Current_SaveFileDialogRequested;
            DialogService.Current.ViewModelDialogRequested += Current_ViewModelDialogRequested;
            DialogService.Current.BrowseFolderDialogRequested += Current_BrowseFolderDialogRequested;
            DialogService.Current.ViewDijtablazatWindowRequested += Current_ViewDijtablazatWindowRequested;
            DialogService.Current.ViewNemzetkoziDijtablazatWindowRequested += Current_ViewNemzetkoziDijtablazatWindowRequested;

            // A missing appSettings key gives null, which String.Format shows as empty text in the
            // version header.
            var Version = System.Configuration.ConfigurationManager.AppSettings.Get("version");

            #region A fomenu

            // Header grid: two auto-width columns for the title and the version, and a star column
            // taking the remaining width, in which the user name is right-aligned.
            var panel = new Grid();
            var c1 = new ColumnDefinition();
            c1.Width = GridLength.Auto;
            panel.ColumnDefinitions.Add(c1);
            c1 = new ColumnDefinition();
            c1.Width = GridLength.Auto;
            panel.ColumnDefinitions.Add(c1);
            c1 = new ColumnDefinition();
            c1.Width = new GridLength(1, GridUnitType.Star);
            panel.ColumnDefinitions.Add(c1);
            panel.RowDefinitions.Add(new RowDefinition());

            var mynew = new TextBlock() { Text = Lokalizacio.Instance.GetUIString("CIMIRATKITOLTOALKALMAZAS"), Margin = new Thickness(20, 0, 20, 4), VerticalAlignment = VerticalAlignment.Bottom, FontFamily = new FontFamily(new Uri("pack://application:,,,/"), "/Fonts/#eurofurence"), FontSize = 20, Foreground = Brushes.White };
            // Switching IsTopmost on and then off brings the window to the front without leaving
            // it topmost; Dispatcher.Invoke lets NeedFocus be raised from any thread.
            Logic.Application.Current.NeedFocus += (o, s) =>
            {
                Dispatcher.Invoke(() =>
                {
                    IsTopmost = true;
                    IsTopmost = false;
                });
            };


            var other = new TextBlock() { Text = String.Format(Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("VERZIO_NEV"), Version), Margin = new Thickness(0, 0, 20, 6), VerticalAlignment = VerticalAlignment.Bottom, FontFamily = new FontFamily(new Uri("pack://application:,,,/"), "/Fonts/#eurofurence"), FontSize = 15, Name = "tHeaderVerzio", Foreground = Brushes.White };

            var username = new TextBlock() { Text = String.Format("{0}  ({1})", App.Current.AktualisFelhasznalo.FelhasznaloNev, App.Current.AktualisFelhasznalo.AktivaciosKod), Margin = new Thickness(20, 0, 20, 4), VerticalAlignment = VerticalAlignment.Bottom, HorizontalAlignment = HorizontalAlignment.Right, FontFamily = new FontFamily(new Uri("pack://application:,,,/"), "/Fonts/#eurofurence"), FontSize = 16, Foreground = Brushes.White };
            panel.Children.Add(mynew);
            panel.Children.Add(other);
            panel.Children.Add(username);
            mynew.SetValue(Grid.ColumnProperty, 0);
            other.SetValue(Grid.ColumnProperty, 1);
            username.SetValue(Grid.ColumnProperty, 2);


            Header = panel;
            tileKilepes.MouseLeftButtonDown += delegate { Close(); };
            // Archiving runs synchronously inside the constructor, before the UpdateManager
            // handlers are attached.
            Archivalas();
            UpdateManager.Instance.GlobalUpdateStarted += UpdateManager_GlobalUpdateStarted;
            UpdateManager.Instance.GlobalUpdateFinished += UpdateManager_GlobalUpdateFinished;
            UpdateManager.Instance.LocalUpdateStarted += UpdateManager_LocalUpdateStarted;
            UpdateManager.Instance.LocalUpdateFinished += UpdateManager_LocalUpdateFinished;
            UpdateManager.Instance.NeedTorzsUpdate += UpdateManager_NeedTorzsUpdate;

            // The Beallitasok condition is polled every 1.5 s instead of being driven by an event.
            _multiBeallitasokTimer.Interval = 1500;
            _multiBeallitasokTimer.Tick += _multiBeallitasokTimer_Tick;
            _multiBeallitasokTimer.Enabled = true;
            #endregion
        }

        #endregion

        #region Elements

        #region Methods

        private bool DisableTileBeallitasok()
        {
            // True only in multi-user mode when SessionManager reports another user logged in to
            // the same company; both the Beallitasok tile click and the polling timer use it to
            // block the settings.
            var disableBeallitas = BeallitasokManager.IsMultiUser && SessionManager.Instance.VanMasEbbeACegbeBejelentkezettFelhasznalo();

            return disableBeallitas;
        }

        private void _multiBeallitasokTimer_Tick(object sender, EventArgs e)
        {
            // Stopped for the whole tick so that a modal alert, which keeps pumping messages,
            // cannot let further ticks stack up; the finally block restarts it even if the alert
            // or the tile change throws.
            _multiBeallitasokTimer.Stop();
            try
            {
                if (DisableTileBeallitasok() && tileBeallitasok.TileState == TileViewItemState.Maximized)
                {
                    Alert(new DialogParameters
                    {
                        Header = Lokalizacio.Instance.GetUIString("ALERT"),
                        Content = Lokalizacio.Instance.GetUIString("BEALLITASLETILTASAMASIKFELHASZNALOMIATT")
                    });
                    // Sends the user back to the main screen, which restores every tile.
                    MaximizeTile(App.TileTipusok.Fokepernyo);
                }
            }
            finally
            {
                _multiBeallitasokTimer.Start();
            }
        }

        void UpdateManager_LocalUpdateFinished(object sender, EventArgs e)
        {
            // The success alert appears only when the global update is not still running and
            // UpdateManager.VoltAdatBetoltes reports loaded data; if both updates overlap,
            // whichever finishes last shows it once. The busy text goes back to BETOLTES.
            App.Current.Dispatcher.Invoke(new Action(() =>
            {
                if (!_isLoadGlobal && UpdateManager.Instance.VoltAdatBetoltes)
                {
                    Alert(new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("UGYFELFAJLOK_BETOLTESE_SIKERES") });
                }
                _isLoadLocal = false;
                IsBusy = false;
                IsBusyText = Lokalizacio.Instance.GetUIString("BETOLTES");
            }));
        }

        void UpdateManager_LocalUpdateStarted(object sender, EventArgs e)
        {
            // Runs through the application dispatcher so the flag and busy indicator change on the
            // UI thread.
            App.Current.Dispatcher.Invoke(new Action(() =>
            {
                _isLoadLocal = true;
                IsBusy = true;
                IsBusyText = Lokalizacio.Instance.GetUIString("UPDATE_LOCAL");
            }));
        }

        void UpdateManager_GlobalUpdateFinished(object sender, EventArgs e)
        {
            // Mirrors the local handler with the flags swapped. Example: global starts, local
            // starts, local finishes (global flag still set, no alert), then global finishes
            // (local flag now false, alert shown).
            App.Current.Dispatcher.Invoke(new Action(() =>
            {
                if (!_isLoadLocal && UpdateManager.Instance.VoltAdatBetoltes)
                {
                    Alert(new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("UGYFELFAJLOK_BETOLTESE_SIKERES") });
                }
                _isLoadGlobal = false;
                IsBusy = false;
                IsBusyText = Lokalizacio.Instance.GetUIString("BETOLTES");
            }));
        }

        void UpdateManager_GlobalUpdateStarted(object sender, EventArgs e)
        {
            App.Current.Dispatcher.Invoke(new Action(() =>
            {
                _isLoadGlobal = true;
                IsBusy = true;
                IsBusyText = Lokalizacio.Instance.GetUIString("UPDATE_GLOBAL");
            }));
        }

        void UpdateManager_NeedTorzsUpdate(object sender, EventArgs e)
        {
            // The flag is cleared before the alert is queued, so repeated NeedTorzsUpdate events
            // show the UJ_UGYFELFAJL message only once.
            if (_needTorzsUpdateMessage)
            {
                _needTorzsUpdateMessage = false;
                App.Current.Dispatcher.Invoke(new Action(() =>
                {
                    Alert(new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("UJ_UGYFELFAJL") });
                }));
            }
        }

        public void SetAblakMeret()
        {
            // Applies the size saved by Window_Closing; when nothing is stored, GetAblakMeret
            // returns null and the size from XAML stays. A maximized window ignores the stored
            // width and height.
            using (var beallitasokManager = new BeallitasokManager())
            {
                var ablakMeret = beallitasokManager.GetAblakMeret();

                if (ablakMeret != null)
                {
                    if (ablakMeret.IsMaximazed)
                    {
                        WindowState = WindowState.Maximized;
                    }
                    else
                    {
                        Width = ablakMeret.Width;
                        Height = ablakMeret.Height;
                        WindowState = WindowState.Normal;
                    }
                }
            }
        }

        public void MaximizeTile(App.TileTipusok tile, bool osszesTobbiTileLetiltasa = false)
        {
            // Only PartnerTorzs, Beallitasok and Fokepernyo are handled; any other value throws.
            // Fokepernyo restores every tile and shrinks each tile's fluid content to Small.
            switch (tile)
            {
                case App.TileTipusok.PartnerTorzs:
                    tilePartnerTorzs.TileState = TileViewItemState.Maximized;
                    tilePartnerTorzsContent.State = FluidContentControlState.Large;
                    break;
                case App.TileTipusok.Beallitasok:
                    tileBeallitasok.TileState = TileViewItemState.Maximized;
                    tileBeallitasokContent.State = FluidContentControlState.Large;
                    break;
                case App.TileTipusok.Fokepernyo:
                    foreach (var itemInner in MyTileView.Items)
                    {
                        var innerTile = itemInner as RadTileViewItem;
                        innerTile.TileState = TileViewItemState.Restored;
                        var contentinner = innerTile.ChildrenOfType<RadFluidContentControl>().FirstOrDefault();
                        if (contentinner != null)
                        {
                            contentinner.State = FluidContentControlState.Small;
                        }
                    }
                    break;
                default:
                    throw new Exception("Nincs ilyen tile!");
            }
            // With osszesTobbiTileLetiltasa true the trigger becomes None, which also makes the
            // tile click handlers below do nothing, as they act only on SingleClick. Every call
            // resets it, so a later call with false enables clicks again.
            MyTileView.TileStateChangeTrigger = osszesTobbiTileLetiltasa ? TileStateChangeTrigger.None : TileStateChangeTrigger.SingleClick;
            MyTileView.UpdateLayout();
        }

        /// <summary>
        ///   Initializes the dialog parameters.
        /// </summary>
        /// <param name = "dp">The dp.</param>
        /// <param name = "windowtype">The kind of dialog window.</param>
        private static void AdjustDialogparameters(DialogParameters dp, MyWindowType windowtype)
        {
            // The owner is always the application's main window, and the dialog is centred on it.
            dp.Owner = App.Current.MainWindow;
            // Defaults are filled only when no header was supplied: a caller that sets Header also
            // gets no default window style and no default button texts.
            if (dp.Header == null)
            {
                switch (windowtype)
                {
                    case MyWindowType.Alert:
                        dp.Header = Lokalizacio.Instance.GetUIString("ALERT", System.Globalization.CultureInfo.CurrentCulture);
                        dp.WindowStyle = App.Current.Resources["RadWindowStyleCustom"] as Style;
                        break;
                    case MyWindowType.Confirm:
                        dp.Header = Lokalizacio.Instance.GetUIString("KERDES");
                        dp.WindowStyle = App.Current.Resources["RadWindowStyleCustom"] as Style;
                        dp.CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM");
                        dp.OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN");
                        break;
                    case MyWindowType.Information:
                        dp.Header = Lokalizacio.Instance.GetUIString("INFORMATION");
                        dp.WindowStyle = App.Current.Resources["RadWindowStyleCustomInfo"] as Style;
                        break;
                    default:
                        break;
                }
            }
            dp.DialogStartupLocation = WindowStartupLocation.CenterOwner;

            // A plain string is wrapped in a wrapping TextBlock 250 wide so long messages break
            // across lines; any other content is used as given.
            if (dp.Content != null && dp.Content is string)
            {
                string mtext = dp.Content as string;
                dp.Content = new TextBlock()
                {
                    Text = mtext,
                    TextWrapping = TextWrapping.Wrap,
                    Width = 250
                };
            }
        }

        private static DialogParameters CreateDialogparameters(object content, EventHandler<Telerik.Windows.Controls.WindowClosedEventArgs> closed, MyWindowType windowtype)
        {
            var dp = new DialogParameters();
            // Adjusting runs before Content is assigned, so Content is still null at that point
            // and a string passed here is used as is, without the TextBlock wrapping. HideAdorner
            // is attached first, then the caller's handler if there is one.
            AdjustDialogparameters(dp, windowtype);
            dp.Content = content;
            dp.Closed += HideAdorner;
            if (closed != null)
            {
                dp.Closed += closed;
            }

            return dp;
        }

        /// <summary>
        /// Radwindow helpers
        /// </summary>
        public static void Confirm(DialogParameters dp)
        {
            // The caller's parameters are adjusted in place. No HideAdorner is attached on this
            // path; the finally block hides the adorner whether the dialog call returns or throws.
            AdjustDialogparameters(dp, MyWindowType.Confirm);
            SetAdornerVisibility(true);
            try
            {
                RadWindow.Confirm(dp);
            }
            finally
            {
                SetAdornerVisibility(false);
            }
        }

        public static void Confirm(object content)
        {
            // Confirm with default parameters; the content may be a string or any UI content.
            SetAdornerVisibility(true);
            try
            {
                RadWindow.Confirm(CreateDialogparameters(content, null, MyWindowType.Confirm));
            }
            finally
            {
                SetAdornerVisibility(false);
            }
        }

        public static void Confirm(object content, EventHandler<Telerik.Windows.Controls.WindowClosedEventArgs> closed)
        {
            // Same as the overload above, with closed added to the dialog's Closed handlers after
            // HideAdorner.
            SetAdornerVisibility(true);
            try
            {
                RadWindow.Confirm(CreateDialogparameters(content, closed, MyWindowType.Confirm));
            }
            finally
            {
                SetAdornerVisibility(false);
            }
        }

        public static void Alert(object content)
        {
            // Alert with default parameters; as with Confirm, the adorner is shown for the call
            // and hidden in finally.
            SetAdornerVisibility(true);
            try
            {
                RadWindow.Alert(CreateDialogparameters(content, null, MyWindowType.Alert));
            }
            finally
            {
                SetAdornerVisibility(false);
            }
        }

        public static void Alert(DialogParameters dp)
        {
            // Adjusts the caller's parameters in place; a caller-supplied Header suppresses the
            // default style, as AdjustDialogparameters shows.
            AdjustDialogparameters(dp, MyWindowType.Alert);
            SetAdornerVisibility(true);
            try
            {
                RadWindow.Alert(dp);
            }
            finally
            {
                SetAdornerVisibility(false);
            }
        }

        public static void Alert(object content, EventHandler<Telerik.Windows.Controls.WindowClosedEventArgs> closed)
        {
            // Same as the overload above, with closed added after HideAdorner.
            SetAdornerVisibility(true);
            try
            {
                RadWindow.Alert(CreateDialogparameters(content, closed, MyWindowType.Alert));
            }
            finally
            {
                SetAdornerVisibility(false);
            }
        }

        private static void HideAdorner(object sender, Telerik.Windows.Controls.WindowClosedEventArgs e)
        {
            // Closed handler that hides the adorner; attached by CreateDialogparameters and by the
            // window-request handlers.
            SetAdornerVisibility(false);
        }

        private void Archivalas()
        {
            // Builds an Archivalas helper with two empty strings and archives only when
            // KellArchivalni says so. ArchivalasInditasa returns an exception instead of throwing,
            // and it is rethrown so it reaches the same catch as any other failure. The catch
            // clears the busy flag and shows the error through the shared dialog service as a
            // Hibajelzes window with an empty result callback.
            try
            {
                using (var archUgyfelem = new Archivalas(string.Empty, string.Empty))
                {
                    if (archUgyfelem.KellArchivalni())
                    {
                        IsBusy = true;

                        Exception archivalasEx = archUgyfelem.ArchivalasInditasa();
                        if (archivalasEx != null)
                        {
                            throw archivalasEx;
                        }

                        IsBusy = false;
                    }
                }
            }
            catch (Exception ex)
            {
                IsBusy = false;
                DialogParameters dp = new DialogParameters(); var item = new HibaWindowViewModel(ex); dp.Content = item; App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Hibajelzes, e => { });
            }
        }

        /// <summary>
        /// A varakozast jelzo adorner lathatosagat allitja
        /// </summary>
        /// <param name = "IsVisible">igaz= latszon</param>
        private static void SetAdornerVisibility(bool IsVisible)
        {
            // Null until the first MainWindow constructor has run, so calls before that are
            // ignored.
            if (mAdorner != null)
            {
                mAdorner.Visibility = IsVisible ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        /// <summary>
        /// trigereli azt, hogy a bufferben levo adat az appoldalrol elkerjen
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void keyboardTimer_Tick(object sender, EventArgs e)
        {
            // Stopping first makes each burst produce one tick. CR and LF are removed before the
            // text goes to App.OnKeyboardScan; for example "123\r" becomes "123". The empty check
            // comes before the removal, so a buffer holding only "\r" is passed on as an empty
            // string.
            _keyboardTimer.Stop();
            if (!string.IsNullOrEmpty(_keyboardBuffer))
            {
                _keyboardBuffer = _keyboardBuffer.Replace("\r", "").Replace("\n", "");
                App.Current.OnKeyboardScan(_keyboardBuffer);
                _keyboardBuffer = string.Empty;
            }
        }

        private void MainWindow_Textinput(object sender, TextCompositionEventArgs e)
        {
            // Restarting the timer on every input means the tick fires only after 60 ms with no
            // input.
            _keyboardTimer.Stop();
            var text = e.Text;
            // A CR is swallowed only when text is already buffered, so a lone Enter still reaches
            // the focused control; LF and CRLF are always swallowed. In every case the text is
            // appended to the buffer.
            if ((!string.IsNullOrEmpty(_keyboardBuffer) && text == "\r") || text == "\n" || text == "\r\n")
            {
                e.Handled = true;
            }

            _keyboardBuffer += text;
            _keyboardTimer.Start();

        }

        private void Current_ViewDijtablazatWindowRequested(object sender, CustomDialogEventArgs e)
        {
            // Shown modeless at screen centre with no owner and no adorner. The Nemzetkozi handler
            // below does the same with its own window type.
            DijtablazatWindow dw = new DijtablazatWindow() { DataContext = e.ViewModel };
            dw.WindowStartupLocation = WindowStartupLocation.CenterScreen;
            dw.Show();
        }

        private void Current_ViewNemzetkoziDijtablazatWindowRequested(object sender, CustomDialogEventArgs e)
        {
            NemzetkoziDijtablazatWindow dw = new NemzetkoziDijtablazatWindow() { DataContext = e.ViewModel };
            dw.WindowStartupLocation = WindowStartupLocation.CenterScreen;
            dw.Show();
        }

        private void Current_BrowseFolderDialogRequested(object sender, DialogEventArgs<BrowseFolderDialogParameters> e)
        {
            SetAdornerVisibility(true);
            // WinForms folder dialog; Path is written back only when the user confirms, otherwise
            // only SelectionConfirmed is cleared.
            System.Windows.Forms.FolderBrowserDialog fbd = new System.Windows.Forms.FolderBrowserDialog();

            if (fbd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                e.Parameters.SelectionConfirmed = true;
                e.Parameters.Path = fbd.SelectedPath;
            }
            else
            {
                e.Parameters.SelectionConfirmed = false;
            }
            SetAdornerVisibility(false);
        }

        private void Current_ViewModelDialogRequested(object sender, CustomDialogEventArgs e)
        {
            SetAdornerVisibility(true);
            // Modal dialog owned by this window; HideAdorner runs on Closed, and DialogResult is
            // copied back to the event args once ShowDialog returns.
            CustomDialogWindow dialog = new CustomDialogWindow();
            dialog.SizeToContent = true; dialog.Owner = this;
            dialog.DataContext = e.ViewModel;
            dialog.WindowStartupLocation = WindowStartupLocation.CenterScreen;
            dialog.Closed += HideAdorner;
            dialog.ShowDialog();
            e.DialogResult = dialog.DialogResult;

        }

        private void Current_SaveFileDialogRequested(object sender, DialogEventArgs<SaveFileDialogParameters> e)
        {
            SetAdornerVisibility(true);
            // The result goes back through the event args: FileName is overwritten only on
            // confirm, so on cancel it keeps the value the caller passed in. OverwritePrompt asks
            // before an existing file is replaced.
            Microsoft.Win32.SaveFileDialog sd = new Microsoft.Win32.SaveFileDialog();
            sd.AddExtension = true;
            sd.CheckPathExists = true;
            sd.CreatePrompt = false;
            sd.OverwritePrompt = true;
            sd.ValidateNames = true;
            sd.Title = e.Parameters.DialogTitle;
            sd.DefaultExt = e.Parameters.DefaultExtension;
            sd.FileName = e.Parameters.FileName;
            sd.Filter = e.Parameters.Filter;
            sd.FilterIndex = 0;

            bool? rsp = sd.ShowDialog();
            if (rsp != null && (bool)rsp)
            {
                e.Parameters.SelectionConfirmed = true;
                e.Parameters.FileName = sd.FileName;
            }
            else
            {
                e.Parameters.SelectionConfirmed = false;
            }
            SetAdornerVisibility(false);
        }

        public static void ShowOpenFileDialog(OpenFileDialogParameters p)
        {
            // Public and static so it can be called with parameters directly, outside the
            // DialogService event. On confirm, FileName gets the first selected file and FileNames
            // all selected files when MultiSelect is on.
            SetAdornerVisibility(true);
            Microsoft.Win32.OpenFileDialog fd = new Microsoft.Win32.OpenFileDialog();
            fd.AddExtension = true;
            fd.CheckFileExists = true;
            fd.CheckPathExists = true;
            fd.FileName = p.FileName;
            fd.Filter = p.Filter;
            fd.FilterIndex = 0;
            fd.Multiselect = p.MultiSelect;
            fd.Title = p.DialogTitle;
            fd.DefaultExt = p.DefaultExtension;

            bool? rsp = fd.ShowDialog();
            if (rsp != null && (bool)rsp)
            {
                p.SelectionConfirmed = true;
                p.FileName = fd.FileName;
                p.FileNames = fd.FileNames;
            }
            else
            {
                p.SelectionConfirmed = false;
            }
            SetAdornerVisibility(false);
        }

        private void Current_OpenFileDialogRequested(object sender, DialogEventArgs<OpenFileDialogParameters> e)
        {
            // Forwards to ShowOpenFileDialog, which shows and hides the adorner itself.
            SetAdornerVisibility(true);
            ShowOpenFileDialog(e.Parameters);
        }

        private void SharedDialogService_ShowWindowRequest(object sender, MvvmShowWindowEventArgs e)
        {
            // The request's callback becomes ResultAction, and HideAdorner and OnConfirmClosed are
            // attached to the parameters before the dialog opens. Prompt dialogs skip
            // AdjustDialogparameters, so this class gives them no owner, default header or
            // centring.
            ResultAction = e.ResultAction;

            e.Dp.Closed += HideAdorner;
            e.Dp.Closed += OnConfirmClosed;
            SetAdornerVisibility(true);

            switch (e.DwtType)
            {
                case DialogWindowType.Information:
                    AdjustDialogparameters(e.Dp, MyWindowType.Information);
                    RadWindow.Alert(e.Dp);
                    break;
                case DialogWindowType.Alert:
                    AdjustDialogparameters(e.Dp, MyWindowType.Alert);
                    RadWindow.Alert(e.Dp);
                    break;
                case DialogWindowType.Prompt:
                    RadWindow.Prompt(e.Dp);
                    break;
                case DialogWindowType.Confirm:
                    AdjustDialogparameters(e.Dp, MyWindowType.Confirm);
                    RadWindow.Confirm(e.Dp);
                    break;
                case DialogWindowType.Hibajelzes:
                    // Hibajelzes uses a separate modal HibaWindow bound to Dp.Content; the Dp
                    // Closed handlers are not raised for it, so ResultAction is not called on this
                    // path, and HideAdorner is attached to the window itself.
                    HibaWindow hibaAblak = new HibaWindow();
                    hibaAblak.DataContext = e.Dp.Content;
                    hibaAblak.Owner = this;
                    hibaAblak.SizeToContent = true;
                    hibaAblak.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                    hibaAblak.Closed += HideAdorner;
                    hibaAblak.Style = (App.Current.Resources["RadWindowStyleCustom"] as Style);
                    hibaAblak.ShowDialog();
                    break;
                default:
                    break;
            }
        }

        private void OnConfirmClosed(object sender, Telerik.Windows.Controls.WindowClosedEventArgs e)
        {
            // Called when a SharedDialogService dialog closes; passes the close arguments,
            // including DialogResult, to the stored ResultAction.
            SetAdornerVisibility(false);
            if (ResultAction != null)
            {
                ResultAction(e);
            }
        }

        private void SharedDialogService_ShowOpenDialogRequest(object sender, MvvmShowOpenDialogEventArgs e)
        {
            // The requester builds the WinForms dialog and it is shown modally here; the adorner
            // is hidden before the callback, which gets the dialog and its result. The save-file
            // and folder handlers below follow the same steps.
            SetAdornerVisibility(true);
            ResultActionOpen = e.ResultAction;
            System.Windows.Forms.DialogResult dialogResult = e.Dialog.ShowDialog();
            SetAdornerVisibility(false);
            if (ResultActionOpen != null)
            {
                ResultActionOpen(e.Dialog, dialogResult);
            }
        }

        private void SharedDialogService_ShowSaveFileDialogRequest(object sender, MvvmShowSaveFileDialogEventArgs e)
        {
            SetAdornerVisibility(true);
            ResultActionSaveFile = e.ResultAction;
            System.Windows.Forms.DialogResult dialogResult = e.Dialog.ShowDialog();
            SetAdornerVisibility(false);
            if (ResultActionSaveFile != null)
            {
                ResultActionSaveFile(e.Dialog, dialogResult);
            }
        }

        private void SharedDialogService_ShowFolderDialogRequest(object sender, MvvmShowFolderDialogEventArgs e)
        {
            SetAdornerVisibility(true);
            ResultActionFolder = e.ResultAction;
            System.Windows.Forms.DialogResult dialogResult = e.Dialog.ShowDialog();
            SetAdornerVisibility(false);
            if (ResultActionFolder != null)
            {
                ResultActionFolder(e.Dialog, dialogResult);
            }
        }

        private void Window_Closing(object sender, Telerik.Windows.Controls.WindowPreviewClosedEventArgs e)
        {
            // The size is saved first, so it is stored even if a confirmation below cancels the
            // close. ActualWidth and ActualHeight are saved; when IsMaximazed is set,
            // SetAblakMeret ignores them next time.
            using (var beallitasokManager = new BeallitasokManager())
            {
                beallitasokManager.SaveAblakMeret(new AblakBeallitas
                {
                    Width = ActualWidth,
                    Height = ActualHeight,
                    IsMaximazed = WindowState == WindowState.Maximized
                });
            }

            // Asks only while the e-mail manager still has queued or failed items. IsCancel is
            // read right after Confirm returns, so this relies on Confirm blocking until the
            // dialog's Closed handler has run; any answer other than OK cancels the close.
            if ((App.Current.EmailManager.SorbanSzamlalo.Osszes > 0
                || App.Current.EmailManager.SikertelenSzamlalo.Osszes > 0))
            {
                bool IsCancel = false;
                Confirm(new DialogParameters()
                {
                    Closed = (o, a) => { IsCancel = a.DialogResult != true; },
                    Content = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FOLY_EMAIL_BIZTOS_KILEP")
                });
                e.Cancel = IsCancel;
            }

            // This check runs only when the e-mail prompt has not already cancelled the close.
            if (e.Cancel != true && (App.Current.FolyamatbanLevoVarazslokSzama > 0))
            {
                // Same pattern when FolyamatbanLevoVarazslokSzama is above 0.
                bool IsCancel = false;
                Confirm(new DialogParameters()
                {
                    Closed = (o, a) => { IsCancel = (a.DialogResult != true); },
                    Content = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FOLY_ROGZ_BIZTOS_KILEP")
                });
                e.Cancel = IsCancel;
            }

            // e.Cancel is a nullable bool, and both null and false let the close go ahead. The
            // backup check runs before ExitFromApp, the wait cursor is cleared even if ExitFromApp
            // throws, and then the WPF application is shut down.
            if ((e.Cancel == null) || (e.Cancel == false))
            {
                AutomatikusBinztonsagiMentes();
                Mouse.OverrideCursor = Cursors.Wait;
                try
                {
                    App.Current.ExitFromApp(true);
                }
                finally
                {
                    Mouse.OverrideCursor = null;
                }
                System.Windows.Application.Current.Shutdown();
            }
        }

        #endregion

        #region Event handlers

        #region Init

        internal void StartupMainWindow(object sender, EventArgs e)
        {
        }

        private void RadTileView_TilesStateChanged(object sender, RadRoutedEventArgs e)
        {
            // Walks the tiles once after any tile state change, skipping items that are not
            // RadTileViewItem. The first maximized or minimized tile found while the layout is
            // normal collapses the margins and hides zero-height tiles; the first restored tile
            // found while it is not normal brings them back and reapplies the template. Either
            // case ends the loop; tiles visited before that point, or all tiles when no switch
            // happens, raise TileStateChanged.
            var view = (RadTileView)e.OriginalSource;

            foreach (var itemInner in view.Items)
            {
                if (itemInner.GetType() == typeof(RadTileViewItem))
                {
                    if ((itemInner as RadTileViewItem).TileState == TileViewItemState.Maximized
                        || (itemInner as RadTileViewItem).TileState == TileViewItemState.Minimized)
                    {
                        if (_stateNormal)
                        {
                            Animateout();
                            _stateNormal = false;
                            SetHiddenVisibility(false, view);
                            break;
                        }
                    }
                    if ((itemInner as RadTileViewItem).TileState == TileViewItemState.Restored && !_stateNormal)
                    {
                        Animatein();
                        _stateNormal = true;
                        SetHiddenVisibility(true, view);
                        view.OnApplyTemplate();
                        break;
                    }
                    TileStateChanged(itemInner as RadTileViewItem);
                }
            }
            // Raised after every change so the open-Feladojegyzek texts are re-read from the
            // database.
            OnPropertyChanged("BelfoldiNyitottFeladas");
            OnPropertyChanged("NemzetkoziNyitottFeladas");
        }

        private void SetHiddenVisibility(bool Visible, RadTileView view)
        {
            // Only tiles whose MinimizedHeight is 0 are affected: they are collapsed while a tile
            // is maximized or minimized and shown again when the layout returns to normal.
            foreach (var item in view.Items)
            {
                if (item != null)
                {
                    if (item.GetType() == typeof(RadTileViewItem))
                    {
                        if ((item as RadTileViewItem).MinimizedHeight == 0)
                        {
                            if (Visible)
                            {
                                (item as RadTileViewItem).Visibility = Visibility.Visible;
                            }
                            else
                            {
                                (item as RadTileViewItem).Visibility = Visibility.Collapsed;
                            }
                        }
                    }
                }
            }
        }

        public void Animateout()
        {
            // Collapses the four margin rows and columns by animating their MaxHeight and MaxWidth
            // to 0. With a zero duration the change is immediate, and the storyboard holds the end
            // value after it completes. These From values equal the To values in Animatein, so
            // change both methods together.
            var animation = new DoubleAnimation(167, 0,
              new Duration(TimeSpan.FromSeconds(0)));

            var animation2 = new DoubleAnimation(122, 0,
              new Duration(TimeSpan.FromSeconds(0)));

            var animation3 = new DoubleAnimation(60, 0,
              new Duration(TimeSpan.FromSeconds(0)));

            var animation4 = new DoubleAnimation(60, 0,
              new Duration(TimeSpan.FromSeconds(0)));

            var sb = new Storyboard
            {
                Children = {
                  animation,animation2,animation3,animation4
              }
            };
            Storyboard.SetTarget(animation, GridMarginTop);
            Storyboard.SetTargetProperty(animation,
              new PropertyPath(RowDefinition.MaxHeightProperty));

            Storyboard.SetTarget(animation2, GridMarginBottom);
            Storyboard.SetTargetProperty(animation2,
              new PropertyPath(RowDefinition.MaxHeightProperty));

            Storyboard.SetTarget(animation3, GridMarginLeft);
            Storyboard.SetTargetProperty(animation3,
              new PropertyPath(ColumnDefinition.MaxWidthProperty));

            Storyboard.SetTarget(animation4, GridMarginRight);
            Storyboard.SetTargetProperty(animation4,
              new PropertyPath(ColumnDefinition.MaxWidthProperty));
            // Once the storyboard completes, the tile view is measured again for the new margins.
            sb.Completed += sb_Completed;
            sb.Begin();
        }

        private void sb_Completed(object sender, EventArgs e)
        {
            MyTileView.UpdateLayout();
        }

        public void Animatein()
        {
            // Reverse of Animateout: brings the margin rows back to 167 and 122 and the columns to
            // 60 each, again with zero duration.
            var animation = new DoubleAnimation(0, 167,
             new Duration(TimeSpan.FromSeconds(0)));

            var animation2 = new DoubleAnimation(0, 122,
              new Duration(TimeSpan.FromSeconds(0)));

            var animation3 = new DoubleAnimation(0, 60,
              new Duration(TimeSpan.FromSeconds(0)));

            var animation4 = new DoubleAnimation(0, 60,
              new Duration(TimeSpan.FromSeconds(0)));

            var sb = new Storyboard
            {
                Children = {
                  animation,animation2,animation3,animation4
              }
            };
            Storyboard.SetTarget(animation, GridMarginTop);
            Storyboard.SetTargetProperty(animation,
              new PropertyPath(RowDefinition.MaxHeightProperty));

            Storyboard.SetTarget(animation2, GridMarginBottom);
            Storyboard.SetTargetProperty(animation2,
              new PropertyPath(RowDefinition.MaxHeightProperty));

            Storyboard.SetTarget(animation3, GridMarginLeft);
            Storyboard.SetTargetProperty(animation3,
              new PropertyPath(ColumnDefinition.MaxWidthProperty));

            Storyboard.SetTarget(animation4, GridMarginRight);
            Storyboard.SetTargetProperty(animation4,
              new PropertyPath(ColumnDefinition.MaxWidthProperty));
            sb.Completed += sb_Completed;
            sb.Begin();
        }
        /// <summary>
        /// Statusz valtas
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void RadTileView_TileStateChanged(object sender, RadRoutedEventArgs e)
        {
            // Sets the fluid content size to match the tile state. Maximizing also records the
            // tile header as AktivTileHeader and reports the tile name to App.OnTileMaximized.
            // Minimized tiles get Normal, except the tile named Email, which gets Small; restored
            // tiles get Small.
            var tile = (RadTileViewItem)e.OriginalSource;
            if (tile != null)
            {
                var content = tile.ChildrenOfType<RadFluidContentControl>().FirstOrDefault();
                if (content != null)
                {
                    switch (tile.TileState)
                    {
                        case TileViewItemState.Maximized:
                            AktivTileHeader = tile.Header.ToString();
                            App.Current.OnTileMaximized(tile.Name);
                            content.State = FluidContentControlState.Large;
                            break;
                        case TileViewItemState.Minimized:
                            if (tile.Name == "Email")
                            {
                                content.State = FluidContentControlState.Small;
                            }
                            else
                            {
                                content.State = FluidContentControlState.Normal;
                            }
                            break;
                        case TileViewItemState.Restored:
                            content.State = FluidContentControlState.Small;
                            break;
                        default:
                            break;
                    }
                }
            }
        }

        public static void ShowInTaskbar(RadWindow control)
        {
            // Show is called first so that the hosting Window found by ParentOfType exists; that
            // window then gets a taskbar entry and the localized title.
            control.Show();

            var win = control.ParentOfType<Window>();

            win.ShowInTaskbar = true;
            win.Title = Lokalizacio.Instance.GetUIString("CIMIRATKITOLTOALKALMAZAS");
        }

        #endregion

        public System.Drawing.Bitmap GetQrKod(string pText)
        {
            // Renders pText through the qrCodeGenerator control into an in-memory PNG and builds a
            // Bitmap from it. The stream stays open, as a Bitmap created from a stream needs that
            // stream for its lifetime; the caller owns the returned Bitmap.
            qrCodeGenerator.Text = pText;
            System.IO.MemoryStream ms = new MemoryStream();
            qrCodeGenerator.ExportToImage(ms, new PngBitmapEncoder());
            System.Drawing.Bitmap b = new System.Drawing.Bitmap(ms, false);
            return b;
        }

        #endregion

        #endregion

        private void Fokepernyo_Activated(object sender, EventArgs e)
        {
        }

        private void tileLehivas_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Acts only when the tile is not already maximized and tile clicks are enabled.
            // App.OnTileMaximized is told first, and IsLehivasosTiltva then stops the rest. At
            // least one active Megallapodas is required; after that, either an open Feladojegyzek
            // (argument true) exists, or RagszamEllenorzes for category 1 passes, showing its own
            // alerts.
            var tile = sender as RadTileViewItem;
            if (tile.TileState != TileViewItemState.Maximized)
            {
                if (MyTileView.TileStateChangeTrigger == TileStateChangeTrigger.SingleClick)
                {
                    App.Current.OnTileMaximized(tile.Name);
                    if (App.Current.IsLehivasosTiltva)
                    {
                        e.Handled = true;
                        return;
                    }
                    UnitOfWorkLocalDb UoW = new UnitOfWorkLocalDb();
                    if (UoW.JegyzekRepo.ListAktivMegallapodasok(DateTime.Now).Count == 0)
                    {
                        Alert(new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("NINCS_AKTIV_MEGALLAPODAS") });
                    }
                    else if (UoW.JegyzekRepo.GetNyitottFeladojegyzek(true) != null || RagszamEllenorzes(true, false, 1, 1))
                    {

                        // With no open Feladojegyzek and the lock free, the tile opens only if the
                        // lock is acquired. In every other case it opens directly: an open one
                        // exists, or none exists but LehivasosJegyzekNyitasLock already reports
                        // locked.
                        if (UoW.JegyzekRepo.GetNyitottFeladojegyzek(true) == null && App.Current.LehivasosJegyzekNyitasLock.isLocked() == false)
                        {
                            if (App.Current.TryAquireLock(App.Current.LehivasosJegyzekNyitasLock))
                            {
                                tile.TileState = TileViewItemState.Maximized;
                            }
                        }
                        else
                        {
                            tile.TileState = TileViewItemState.Maximized;
                        }
                    }
                }
                // Marked handled whenever the tile was not maximized, so RadTileView does not
                // maximize it by itself; only the branches above change its state.
                e.Handled = true;
            }
        }

        private void tileRogzites_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Same flow as tileLehivas_MouseLeftButtonDown, but with
            // GetNyitottFeladojegyzek(false) and JegyzekNyitasLock, and without the
            // OnTileMaximized call or the IsLehivasosTiltva check.
            var tile = sender as RadTileViewItem;
            if (tile.TileState != TileViewItemState.Maximized)
            {
                if (MyTileView.TileStateChangeTrigger == TileStateChangeTrigger.SingleClick)
                {
                    UnitOfWorkLocalDb UoW = new UnitOfWorkLocalDb();
                    if (UoW.JegyzekRepo.ListAktivMegallapodasok(DateTime.Now).Count == 0)
                    {
                        Alert(new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("NINCS_AKTIV_MEGALLAPODAS") });
                    }
                    else if (UoW.JegyzekRepo.GetNyitottFeladojegyzek(false) != null || RagszamEllenorzes(true, false, 1, 1))
                    {

                        if (UoW.JegyzekRepo.GetNyitottFeladojegyzek(false) == null && App.Current.JegyzekNyitasLock.isLocked() == false)
                        {
                            if (App.Current.TryAquireLock(App.Current.JegyzekNyitasLock))
                            {
                                tile.TileState = TileViewItemState.Maximized;
                            }
                        }
                        else
                        {
                            tile.TileState = TileViewItemState.Maximized;
                        }
                    }
                }
                e.Handled = true;
            }
        }

        //nemzetkozi
        private void tileNemzetkoziRogzites_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Same flow using NemzetkoziJegyzekRepo and RagszamEllenorzes category 2; it shares
            // JegyzekNyitasLock with tileRogzites_MouseLeftButtonDown, so a lock taken by one also
            // affects the other.
            var tile = sender as RadTileViewItem;
            if (tile.TileState != TileViewItemState.Maximized)
            {
                if (MyTileView.TileStateChangeTrigger == TileStateChangeTrigger.SingleClick)
                {
                    UnitOfWorkLocalDb UoW = new UnitOfWorkLocalDb();
                    if (UoW.NemzetkoziJegyzekRepo.ListAktivMegallapodasok(DateTime.Now).Count == 0)
                    {
                        Alert(new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("NINCS_AKTIV_MEGALLAPODAS") });
                    }
                    else if (UoW.NemzetkoziJegyzekRepo.GetNyitottFeladojegyzek(false) != null || RagszamEllenorzes(true, false, 1, 2))
                    {

                        if (UoW.NemzetkoziJegyzekRepo.GetNyitottFeladojegyzek(false) == null && App.Current.JegyzekNyitasLock.isLocked() == false)
                        {
                            if (App.Current.TryAquireLock(App.Current.JegyzekNyitasLock))
                            {
                                tile.TileState = TileViewItemState.Maximized;
                            }
                        }
                        else
                        {
                            tile.TileState = TileViewItemState.Maximized;
                        }
                    }
                }
                e.Handled = true;
            }
        }

        private void Email_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Creates the large e-mail control once, on the first click while the container is
            // empty, sharing App.Current.EmailManager with the small one. The event is not marked
            // handled, so the tile view still changes the tile state.
            if ((sender as RadTileViewItem).TileState != TileViewItemState.Maximized
                && emailContanier.Children.Count == 0
                && MyTileView.TileStateChangeTrigger == TileStateChangeTrigger.SingleClick)
            {
                var newdetailcontorl = new ucEmailNagy()
                {
                    DataContext = App.Current.EmailManager,
                    HorizontalAlignment = HorizontalAlignment.Stretch,
                    VerticalAlignment = VerticalAlignment.Stretch
                };
                emailContanier.Children.Add(newdetailcontorl);
            }
        }

        private void tileBeallitasok_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Refuses to open the settings tile while DisableTileBeallitasok is true; the polling
            // timer covers the condition turning true after the tile is open. This alert passes
            // its own Header, so AdjustDialogparameters applies no default style to it.
            var tile = sender as RadTileViewItem;
            if (tile.TileState != TileViewItemState.Maximized)
            {
                if (MyTileView.TileStateChangeTrigger == TileStateChangeTrigger.SingleClick)
                {
                    if (DisableTileBeallitasok())
                    {
                        Alert(new DialogParameters()
                        {
                            Header = Lokalizacio.Instance.GetUIString("ALERT"),
                            Content = Lokalizacio.Instance.GetUIString("BEALLITASLETILTASAMASIKFELHASZNALOMIATT")
                        });
                    }
                    else
                    {
                        tile.TileState = TileViewItemState.Maximized;
                    }
                }

                e.Handled = true;
            }
        }

        public bool RagszamEllenorzes(bool IsUjJegyzek, bool IsSilent, int szuksegesMennyiseg, int iRagszamKategoria)
        {
            // Checks usable stock for category iRagszamKategoria and returns true only when at
            // least szuksegesMennyiseg remain and the latest Ervig lies in the future. Idoige is
            // default(DateTime) when the history is empty, which counts as expired. IsSilent skips
            // every alert; otherwise an alert appears only if the FigyelmeztetoUzenetBeallitas
            // flag for the context chosen by IsUjJegyzek is on.
            Cimiratkitolto.DataRepository.UnitOfWorkLocalDb UoW = new Cimiratkitolto.DataRepository.UnitOfWorkLocalDb();
            int Mennyi = UoW.Ragszamok.GetFelhasznalhatoRagszamok(iRagszamKategoria);
            DateTime Idoige = UoW.Ragszamok.GetRagszamHistory(iRagszamKategoria).OrderByDescending(e=>e.Ervig).Select(e => e.Ervig).FirstOrDefault();


            Cimiratkitolto.Model.FigyelmeztetoUzenetBeallitas figyelmeztetoUzenetBeallitas = new Cimiratkitolto.Logic.BeallitasokManager().GetFigyelmeztetoUzenetBeallitas();

            if (!IsSilent)
            {
                // Empty or expired: shows RAGSZAM_ELFOGYOTT and returns at once. When the flag for
                // this context is off, control falls through to the low-stock check instead.
                if (Mennyi <= 0 || Idoige < DateTime.Now)
                {
                    if ((IsUjJegyzek && figyelmeztetoUzenetBeallitas.bUjFeladojegyzekNyitasakor) || (!IsUjJegyzek && figyelmeztetoUzenetBeallitas.bUjKuldemenyRogzitesekor))
                    {
                        Alert(new DialogParameters() { Content = Cimiratkitolto.Gui.Services.DialogService.HyperlinkDialogs.TrackingNumber(Lokalizacio.Instance.GetUIString("RAGSZAM_ELFOGYOTT")) });
                        return Mennyi >= szuksegesMennyiseg && Idoige > DateTime.Now;
                    }
                }
            }

            if (!IsSilent)
            {
                // This block is skipped only when Mennyi is 0 and szuksegesMennyiseg is 0 or less.
                // && binds tighter than ||, so the warning shows when Mennyi - szuksegesMennyiseg
                // <= iDarab, or when the expiry is within iNap days but still after today.
                // Example: Mennyi 8, need 1, iDarab 10 gives 7 <= 10 and a KEVES_RAGSZAM alert;
                // Ervig 3 days ahead with iNap 5 also warns.
                if (Mennyi != 0 || Mennyi < szuksegesMennyiseg)
                {
                    if (Mennyi - szuksegesMennyiseg <= (figyelmeztetoUzenetBeallitas.iDarab)
                            || Idoige.AddDays(-figyelmeztetoUzenetBeallitas.iNap) < DateTime.Now.Date
                                && Idoige > DateTime.Now.Date)
                    {
                        if ((IsUjJegyzek && figyelmeztetoUzenetBeallitas.bUjFeladojegyzekNyitasakor) || (!IsUjJegyzek && figyelmeztetoUzenetBeallitas.bUjKuldemenyRogzitesekor))
                        {
                            Alert(new DialogParameters() { Content = Cimiratkitolto.Gui.Services.DialogService.HyperlinkDialogs.TrackingNumber(Lokalizacio.Instance.GetUIString("KEVES_RAGSZAM")) });
                        }
                    }
                }
            }
            // Example: Mennyi 5, need 1, Ervig tomorrow gives true; Mennyi 0 with need 1 gives
            // false whatever the date.
            return Mennyi >= szuksegesMennyiseg && Idoige > DateTime.Now;
        }

        private void AutomatikusBinztonsagiMentes()
        {
            // Called from Window_Closing. The next backup falls due BiztonsagiMentesXNaponta days
            // after the last one; for example, last on the 10th with 7 days is due from the 17th.
            // A never-set date (DateTime.MinValue) is due at once, but only the current time is
            // stored, so that first close starts the interval without a backup.
            BeallitasokManager BeallitasokManager = new BeallitasokManager();
            Alapbeallitasok alapBeallitasok = BeallitasokManager.GetAlapbeallitasok();

            DateTime UtolsoGeneraltBipCimkeNapja = alapBeallitasok.UtolsoAutomatikusBiztonsagimentesIdopontja.Add(new TimeSpan(alapBeallitasok.BiztonsagiMentesXNaponta, 0, 0, 0));

            if (UtolsoGeneraltBipCimkeNapja.Date <= DateTime.Now.Date)
            {
                if (alapBeallitasok.UtolsoAutomatikusBiztonsagimentesIdopontja == DateTime.MinValue)
                {
                    alapBeallitasok.UtolsoAutomatikusBiztonsagimentesIdopontja = DateTime.Now;
                    BeallitasokManager.SavAlapbeallitasok(alapBeallitasok);
                }
                else
                {
                    // The backup is offered only when SessionManager reports no other logged-in
                    // user, and runs only on an OK answer; bContinueAccepted is read after Confirm
                    // returns.
                    if (!SessionManager.Instance.VanMasBejelentkezettFelhasznalo())
                    {
                        bool? bContinueAccepted = null;
                        Confirm(new DialogParameters()
                        {
                            CancelButtonContent = Lokalizacio.Instance.GetUIString("MEGSEM").ToUpper(),
                            OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN").ToUpper(),
                            Header = Lokalizacio.Instance.GetUIString("MEGEROSITES"),
                            Content = Lokalizacio.Instance.GetUIString("AUTO_MENTES_ADMINMODE"),
                            Closed = delegate (object sX, Telerik.Windows.Controls.WindowClosedEventArgs eX)
                            {
                                bContinueAccepted = eX.DialogResult;
                            }
                        });
                        if (bContinueAccepted == true)
                        {
                            IsBusy = true;
                            App.Current.Dispatcher.Invoke(DispatcherPriority.Background, new Action(delegate
                            {
                                // Without this line the IsBusy variable will never be set to true and the modal window will 
                                // not display when the ProcessCommand executes (EVEN THOUGH,the IsBusy property has been 
                                // correctly set to true just before coming into this routine).  
                            }));
                            // StartHelper gets 1, the install path, the BACKUP folder under USER
                            // and the temp path; this method then blocks in WaitForExit until the
                            // helper process ends.
                            var process = App.Current.StartHelper(1, ApplicationInstallPath, $@"{ApplicationInstallPath}\USER\BACKUP", Path.GetTempPath());
                            // The date is stored only when the backup process started and exited
                            // with code 0.
                            if (process != null)
                            {
                                process.WaitForExit();
                                if (process.ExitCode == 0)
                                {
                                    alapBeallitasok.UtolsoAutomatikusBiztonsagimentesIdopontja = DateTime.Now;
                                    BeallitasokManager.SavAlapbeallitasok(alapBeallitasok);
                                }
                            }

                            IsBusy = false;
                        }
                    }
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            // The handler is copied to a local first so an unsubscribe between the null check and
            // the call cannot leave it null.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        /// <summary>
        /// Raised by RadTileView_TilesStateChanged for each tile it reports.
        /// </summary>
        public delegate void TileStateChangedEventHandler(RadTileViewItem radTileViewItem);
        public event TileStateChangedEventHandler TileStateChanged;
    }
}
