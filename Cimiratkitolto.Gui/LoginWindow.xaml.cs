/*
 * The login dialog checks the typed password through the LoginViewModel, raises LoginSuccessful
 * once, and shuts the application down after the third failure. It also registers a new client
 * file as a chain of steps. The client file picker's callback opens the key file picker, and that
 * callback loads the key and starts a BackgroundWorker, which passes the stored path and key to
 * UgyfelFajlManager. On completion the path is cleared and the user list is refreshed. File
 * pickers are requested through DialogService and shown by MainWindow.ShowOpenFileDialog.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Threading;
using Telerik.Windows.Controls;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic;
using System.Windows.Controls;
using Microsoft.Win32;
using Cimiratkitolto.Gui.Services.DialogService;
using DialogService = Cimiratkitolto.Gui.Services.DialogService.DialogService;
using Cimiratkitolto.Logic.UgyfelFajl;
using Application = System.Windows.Application;

namespace Cimiratkitolto.Gui
{
  /// <summary>
  /// Login ablak.
  /// </summary>
  public partial class LoginWindow : RadWindow
  {
    #region Private betagok.
    private readonly BackgroundWorker bw;

    /// <summary>
    /// Rossz jelszó számláló.
    /// </summary>
    private int _counter;

    /// <summary>
    /// Be van-e lépve?
    /// </summary>
    private bool _loggedIn;
    #endregion

    #region Konstruktorok
    /// <summary>
    /// Konstruktor
    /// </summary>
    public LoginWindow()
    {
      this.InitializeComponent();
      // The window is shown from the constructor itself, so it appears as soon as it is created,
      // with a taskbar entry carrying the localized title.
      LoginWindow.ShowInTaskbar(this, Lokalizacio.Instance.GetUIString("CIMIRATKITOLTOALKALMAZAS"));
      bw = new BackgroundWorker();

      this.bw.DoWork += new
        DoWorkEventHandler(bw_DoWork);

      this.bw.RunWorkerCompleted += new
        RunWorkerCompletedEventHandler(bw_RunWorkerCompleted);

      
      DialogService.Current.OpenFileDialogRequested += Current_OpenFileDialogRequested;

      // Tooltips get a display time of Int32.MaxValue milliseconds, so they stay open while
      // hovered; metadata overrides apply process-wide.
      ToolTipService.ShowDurationProperty.OverrideMetadata(typeof(DependencyObject),
                                                           new FrameworkPropertyMetadata(Int32.MaxValue));
    }
    #endregion

    #region Publikus eventek
    /// <summary>
    /// Sikeres bejelentkezés esemény.
    /// </summary>
    internal event EventHandler LoginSuccessful;

    /// <summary>
    /// Bezárás esemény.
    /// </summary>
    internal event EventHandler CloseEvent;

    #endregion

    #region Private data members
    /// <summary>
    /// This holds the loaded key content, not a path; BrowseCallback fills it before the worker
    /// starts.
    /// </summary>
    private string _ugyfelFajlKey;
    private string _ugyfelFajlPath;
    #endregion

    #region Private methods.

    /// <summary>
    /// This runs whether or not registration succeeded. Refreshing the users lets a newly
    /// registered client appear in the list.
    /// </summary>
    private void bw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
    {
      _ugyfelFajlPath = string.Empty;
      this.Model.RefreshFelhasznalok();
      bsIndicator.IsBusy = false;
    }

    private void bw_DoWork(object sender, DoWorkEventArgs e)
    {

      // A missing setting does not throw: Convert gives false for a null OnLineMode and 0 for a
      // null day limit. A non-numeric value throws here, outside the try, and ends the worker with
      // that error.
      var onLine = Convert.ToBoolean(System.Configuration.ConfigurationManager.AppSettings["OnLineMode"]);
      var ragszamdd = Convert.ToInt32(System.Configuration.ConfigurationManager.AppSettings["RagszamBetoltMaxElteresNap"]);
      var oFfragszamdd = Convert.ToInt32(System.Configuration.ConfigurationManager.AppSettings["RagszamBetoltOfflineMaxElteresNap"]);



      UgyfelFajlManager ufManager = new UgyfelFajlManager();
      
      try
      {
        ufManager.UjUgyfelRegisztracio(_ugyfelFajlPath, _ugyfelFajlKey, onLine, ragszamdd, oFfragszamdd);
      }
      catch (Exception ex)
      {
        // DoWork runs off the UI thread, so the message box is shown through the dispatcher. The
        // exception message is used as a localization key. If its text equals that of
        // UGYFEL_FAJL_MAR_LETEZO_UGYFEL, an information icon is shown instead of an error icon.
        this.Dispatcher.Invoke(() =>
        {                  
          System.Windows.Forms.MessageBox.Show(Lokalizacio.Instance.GetUIString(ex.Message), "!!!!",
              System.Windows.Forms.MessageBoxButtons.OK,
              Lokalizacio.Instance.GetUIString(ex.Message) == Lokalizacio.Instance.GetUIString("UGYFEL_FAJL_MAR_LETEZO_UGYFEL") ? System.Windows.Forms.MessageBoxIcon.Information : System.Windows.Forms.MessageBoxIcon.Error);
        });
      }
    }

    /// <summary>
    /// Jelszó közvetlen módosítása
    /// </summary>
    /// <param name="sender">Küldő</param>
    /// <param name="e">Esemény adatok</param>
    private void Login_Click(object sender, RoutedEventArgs e)
    {
      lock (this)
      {
        // A fixed password opens ChangePasswordDialog for the selected user instead of logging in,
        // then clears the box. If the DataContext is not a LoginViewModel, this input does
        // nothing.
        if (pwdBox.Password.Equals("<ADMIN_PASSWORD>"))
        {
          LoginViewModel model = this.DataContext as LoginViewModel;
         if (model != null)
         {
            ChangePasswordDialog pswd = new ChangePasswordDialog(model.KivalasztottFelhasznalo) { Owner = this };
            pswd.ShowDialog();
            pwdBox.Password = string.Empty;
            return;
         }
        }
        else if (Model.Login(pwdBox.Password))
        {
          // The flag makes sure LoginSuccessful is raised only for the first successful login,
          // even if the button is pressed again.
          if (!_loggedIn)
          {
            LoginSuccessful(this, null);
          }

          _loggedIn = true;
        }
        else
        {
            DialogParameters par = new DialogParameters();
            // On the 1st and 2nd wrong password (_counter 0 and 1), the not-matching message is
            // shown. On the 3rd (_counter 2), the final failure message is shown, and
            // ErrorWindowClosed shuts down when it closes.
            par.Content = _counter == 2 ? Lokalizacio.Instance.GetUIString("BELEPES_SIKERTELEN") : Lokalizacio.Instance.GetUIString("JELSZO_NEM_MEGFELELO");
            par.Header = Lokalizacio.Instance.GetUIString("HIBA");
            par.Closed = ErrorWindowClosed;
          
            // The count is raised before Alert, so ErrorWindowClosed sees the new value when this
            // alert closes.
            _counter++;

			RadWindow.Alert(par);
        }
      }
    }

    private void ErrorWindowClosed(object sender, WindowClosedEventArgs e)
    {
        if (_counter == 3)
        {
            Application.Current.Shutdown();
        }
    }

    /// <summary>
    /// Bezárás gomb lenyomás.
    /// </summary>
    /// <param name="sender">Küldő</param>
    /// <param name="e">Esemény adatok</param>
    private void Close_Click(object sender, RoutedEventArgs e)
    {
      // Bezárás esemény
      
      CloseEvent(this, null);
    }

    /// <summary>
    /// Ügyfél fájl kiválasztása
    /// </summary>
    /// <param name="sender">Küldő</param>
    /// <param name="e">Esemény adatok</param>
    private void UjCeg_Click(object sender, RoutedEventArgs e)
    {
      Browse();
    }

    private void Browse()
    {
      
      Services.DialogService.OpenFileDialogParameters p = new Services.DialogService.OpenFileDialogParameters();
      p.DialogTitle = Lokalizacio.Instance.GetUIString("UGYFELFAJL_VALASZTAS");
      p.Filter = new Services.DialogService.FilterBuilder().
        Add("UGYFELFAJL_DOC", "*.ugyfelfajl").
        Add("ALL_FILES", "*.*").ToString();
      DialogService.Current.DisplayDialog(p, BrowseFirstCallback);
    }

    void BrowseFirstCallback(Services.DialogService.OpenFileDialogParameters p)
    {
      if (p.SelectionConfirmed)
      {
        // The client file path is kept for bw_DoWork. Cancelling the key picker that follows
        // leaves this path set without starting registration.
        _ugyfelFajlPath = p.FileName;
        Services.DialogService.OpenFileDialogParameters p2 = new Services.DialogService.OpenFileDialogParameters();
        p2.DialogTitle = Lokalizacio.Instance.GetUIString("KULCSFAJL_VALASZTAS");
        p2.Filter = new Services.DialogService.FilterBuilder().
          Add("KEY_DOC", "*.ckk").
          Add("ALL_FILES", "*.*").ToString();
        DialogService.Current.DisplayDialog(p2, BrowseCallback);
      }
    }

    void BrowseCallback(Services.DialogService.OpenFileDialogParameters p)
    {
      if (p.SelectionConfirmed)
      {
        ActivationCodeManager acMan = new ActivationCodeManager();
        try
        {
          // If LoadFromFile throws, the worker is not started and the busy indicator is not turned
          // on.
          _ugyfelFajlKey = Sickratizer.Instance.LoadFromFile(p.FileName);

          bsIndicator.IsBusy = true;
          bw.RunWorkerAsync();
        }
        catch (Exception ex)
        {
          Logolas.Instance.Error("Nem sikerült az ügyfél fájl betöltése!", ex);
          MainWindow.Alert(Lokalizacio.Instance.GetUIString("UGYFELFAJL_BETOLTES_SIKERTELEN"));
        }
      }
    }

    void Current_OpenFileDialogRequested(object sender, DialogEventArgs<Services.DialogService.OpenFileDialogParameters> e)
    {
      MainWindow.ShowOpenFileDialog(e.Parameters);
    }
    #endregion

    #region Publikus property-k
    /// <summary>
    /// ViewModel modell
    /// </summary>
    private LoginViewModel Model
    {
      // This yields null when the DataContext is not a LoginViewModel.
      get { return this.DataContext as LoginViewModel; }
    }

    public RadBusyIndicator Busy
    {
      get { return this.bsIndicator; }
    }
    #endregion

    #region Statikus metódusok

    private void RadWindow_Loaded(object sender, RoutedEventArgs e)
    {
      // Focus is queued on the dispatcher so it is set after the current loading work finishes.
      this.Dispatcher.BeginInvoke(new Action(() =>
          {
            pwdBox.Focus();
          }));
    }

    public static void ShowInTaskbar(RadWindow control, string title)
    {
      // Show comes first because the host Window is found by walking up from the shown control.
      // Taskbar visibility and title are set on that host, not on the RadWindow.
      control.Show();
      Window window = control.ParentOfType<Window>();
      window.ShowInTaskbar = true;
      window.Title = title;
    }

    #endregion

  }
}
