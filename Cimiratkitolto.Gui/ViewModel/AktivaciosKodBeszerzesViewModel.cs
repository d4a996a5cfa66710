/*
 * Obtains an activation code either by downloading a client file or by loading one the user picks
 * from disk with a matching key file, and raises AktivaciosKodBiztositva if the loaded data holds
 * a code. The download path generates a key, looks up the file URL on a pool thread, then starts a
 * download task wrapped in the nested LetoltesViewModel, whose completion triggers loading. Both
 * paths end in LoadData, which loads asynchronously and reports through FinishLoadData on the UI
 * dispatcher. _key carries the generated key from StartDownload to FinishDownload, and _fileName
 * carries the chosen client file between the two browse dialogs.
 */
using System;
using System.Configuration;
using System.Runtime.Remoting.Messaging;
using System.Windows.Input;
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Download;
using Cimiratkitolto.Model;
using Cimiratkitolto.Gui.Services;

namespace Cimiratkitolto.Gui.ViewModel
{
	public class AktivaciosKodBeszerzesViewModel : ViewModelBase
	{
		private ICommand _browseCommand;
		private string _busyString;
		private ICommand _cancelDownloadCommand;
		private LetoltesViewModel _download;
		private ICommand _downloadCommand;
		/// <summary>
		/// Set by CancelDownload so the view shows the acknowledge step; cleared when a download
		/// starts or finishes and by AcknowledgeError.
		/// </summary>
		private bool _downloadErrorOccured;
		private bool _downloadInProgress;
		private ICommand _errorAcknowledgeCommand;
		private ICommand _exitCommand;
		/// <summary>
		/// Client file chosen in the first browse dialog, held only until the key file dialog
		/// closes; BrowseCallback resets it to null on every outcome.
		/// </summary>
		private string _fileName;
		private bool _isBusy;
		/// <summary>
		/// Key generated in StartDownload and reused in FinishDownload to load the downloaded file;
		/// the browse path reads its key from a file instead.
		/// </summary>
		private string _key;

		public AktivaciosKodBeszerzesViewModel()
			: base(false)
		{
		}

		public bool IsBusy
		{
			get { return _isBusy; }
			private set
			{
				if (_isBusy != value)
				{
					_isBusy = value;
					OnPropertyChanged("IsBusy");
				}
			}
		}

		public bool IsOnline
		{
			// A missing OnLineMode setting reads as false, since Convert.ToBoolean returns false
			// for a null string; any value other than true or false (case-insensitive) throws
			// FormatException.
			get { return Convert.ToBoolean(ConfigurationManager.AppSettings["OnLineMode"]); }
		}

		public string BusyString
		{
			get { return _busyString; }
			set
			{
				if (_busyString != value)
				{
					_busyString = value;
					OnPropertyChanged("BusyString");
				}
			}
		}

		public bool DownloadInProgress
		{
			get { return _downloadInProgress; }
			private set
			{
				if (_downloadInProgress != value)
				{
					_downloadInProgress = value;
					OnPropertyChanged("DownloadInProgress");
				}
			}
		}

		public bool DownloadErrorOccured
		{
			get { return _downloadErrorOccured; }
			set
			{
				if (_downloadErrorOccured != value)
				{
					_downloadErrorOccured = value;
					OnPropertyChanged("DownloadErrorOccured");
				}
			}
		}

		/// <summary>
		/// The setter moves the DownloadCompleted subscription from the old task view model to the
		/// new one, so a replaced download no longer reaches FinishDownload.
		/// </summary>
		public LetoltesViewModel Download
		{
			get { return _download; }
			private set
			{
				if (_download != value)
				{
					if (_download != null)
						_download.DownloadCompleted -= _download_DownloadCompleted;

					_download = value;
					OnPropertyChanged("Download");

					if (_download != null)
						_download.DownloadCompleted += _download_DownloadCompleted;
				}
			}
		}

		/// <summary>
		/// Each command is created on first get and cached, so bindings always receive the same
		/// instance.
		/// </summary>
		public ICommand DownloadCommand
		{
			get
			{
				if (_downloadCommand == null)
					_downloadCommand = new RelayCommand(() => StartDownload());
				return _downloadCommand;
			}
		}

		public ICommand BrowseCommand
		{
			get
			{
				if (_browseCommand == null)
					_browseCommand = new RelayCommand(() => Browse());
				return _browseCommand;
			}
		}

		public ICommand CancelDownloadCommand
		{
			get
			{
				if (_cancelDownloadCommand == null)
					_cancelDownloadCommand = new RelayCommand(() => CancelDownload());
				return _cancelDownloadCommand;
			}
		}

		public ICommand ErrorAcknowledgeCommand
		{
			get
			{
				if (_errorAcknowledgeCommand == null)
					_errorAcknowledgeCommand = new RelayCommand(() => AcknowledgeError());
				return _errorAcknowledgeCommand;
			}
		}

		public ICommand ExitCommand
		{
			get
			{
				if (_exitCommand == null)
					_exitCommand = new RelayCommand(() => OnExitRequested());
				return _exitCommand;
			}
		}

		public event EventHandler ExitRequested;

		private void OnExitRequested()
		{
			if (ExitRequested != null)
				ExitRequested(this, EventArgs.Empty);
		}

		private void _download_DownloadCompleted(object sender, EventArgs e)
		{
			// Invoke runs FinishDownload on the application's UI dispatcher and blocks the raising
			// thread until it returns.
			App.Current.Dispatcher.Invoke(() => FinishDownload());
		}

		/// <summary>
		/// The download flags are cleared first so the progress view closes even if loading fails;
		/// the catch only covers synchronous failures such as reading Download.FilePath or starting
		/// the call, because errors from the load itself surface later in FinishLoadData.
		/// </summary>
		private void FinishDownload()
		{
			var akt = new ActivationCodeManager();
			DownloadErrorOccured = false;
			DownloadInProgress = false;

			try
			{
				LoadData(akt, Download.FilePath, _key);
			}
			catch (Exception ex)
			{
				Logolas.Instance.Error("Hiba történt az ügyfél fájl bedolgozása közben!", ex);
				MainWindow.Alert(Lokalizacio.Instance.GetUIString("UGYFELFAJL_BETOLTES_SIKERTELEN"));
			}
		}

		private void LoadData(ActivationCodeManager akt, string path, string key)
		{
			// Loading runs on a pool thread via BeginInvoke; exceptions there are not caught by
			// the surrounding try, only by EndInvoke, which FinishLoadData calls.
			Action<string, string> f = akt.LoadUgyfelFajl;

			// The manager is passed as the async state so FinishLoadData can check
			// VanAktivaciosKod on the same object that did the loading.
			f.BeginInvoke(path, key, LoadDataCallBack, akt);
			// Setting the busy state after BeginInvoke is still ordered before FinishLoadData when
			// LoadData runs on the UI thread, since FinishLoadData is queued to that same
			// dispatcher, which stays occupied until this method returns.
			BusyString = Lokalizacio.Instance.GetUIString("BETOLTES");
			IsBusy = true;
		}

		private void LoadDataCallBack(IAsyncResult ar)
		{
			// The AsyncCallback runs on a pool thread; Invoke hands the result to FinishLoadData
			// on the UI thread.
			App.Current.Dispatcher.Invoke(new Action<IAsyncResult>(FinishLoadData), ar);
		}

		private void FinishLoadData(IAsyncResult ar)
		{
			IsBusy = false;

			bool sikertelen = false;
			try
			{
				((Action<string, string>)((AsyncResult)ar).AsyncDelegate).EndInvoke(ar);
			}
			catch (Exception ex)
			{
				Logolas.Instance.Error("Nem sikerült az ügyfél fájl betöltése!", ex);
				sikertelen = true;
			}

			// The code check comes first, so a manager that already holds an activation code
			// counts as success even if EndInvoke threw; only without a code does the failure flag
			// choose between the load-failed and the no-code alert.
			if ((ar.AsyncState as ActivationCodeManager).VanAktivaciosKod)
				OnAktivaciosKodBiztositva();
			else if (sikertelen)
				MainWindow.Alert(Lokalizacio.Instance.GetUIString("UGYFELFAJL_BETOLTES_SIKERTELEN"));
			else
			{
				Logolas.Instance.Error("A betöltött ügyfél fájl nem tartalmazott aktivációs kódot!");
				MainWindow.Alert(Lokalizacio.Instance.GetUIString("BETOLTES_NINCS_AKTIVACIOS_KOD"));
			}
		}

		private void StartDownload()
		{
			DownloadErrorOccured = false;

			// A new key is generated for every download attempt.
			_key = Sickratizer.Instance.CreateKey();
			GetUgyfelFajlUrl(_key);
		}

		private void GetUgyfelFajlUrl(string key)
		{
			Func<string, string> f = new ActivationCodeManager().GetUgyfelFajlUrl;

			// The delegate itself is passed as the async state so the callback can call EndInvoke
			// on it.
			f.BeginInvoke(key, GetUgyfelFajlCallback, f);

			BusyString = Lokalizacio.Instance.GetUIString("KAPCSOLODAS");
			IsBusy = true;
		}

		private void GetUgyfelFajlCallback(IAsyncResult ar)
		{
			// EndInvoke rethrows any exception from GetUgyfelFajlUrl here on the pool thread; it is
			// logged and the URL stays null.
			string url = null;
			try
			{
				url = (ar.AsyncState as Func<string, string>).EndInvoke(ar);
			}
			catch (Exception ex)
			{
				Logolas.Instance.Error("Nem sikerült az ügyfél fájl címének lekérése!", ex);
			}

			// The URL, or null after a failed lookup, is handed to ContinueDownload on the UI
			// thread.
			App.Current.Dispatcher.Invoke(new Action<string>(ContinueDownload), url);
		}

		private void ContinueDownload(string url)
		{
			IsBusy = false;

			if (url != null)
			{
				// The file goes into the current user's TorzsKonyvtarPath; assigning Download also
				// subscribes FinishDownload to its completion.
				Download = new LetoltesViewModel(DownloadManager.Instance.NewDownloadTask(DownloadType.LocalTorzs, url, FelhasznaloEntity.AktualisFelhasznalo.TorzsKonyvtarPath, null));
				DownloadInProgress = true;
				DownloadErrorOccured = false;
			}
			else
				MainWindow.Alert(Lokalizacio.Instance.GetUIString("LETOLTES_SIKERTELEN"));
		}

		/// <summary>
		/// Browsing takes two dialogs in sequence, first the client file (*.ugyfelfajl) and then
		/// the key file (*.ckk); cancelling the first ends the flow without opening the second.
		/// </summary>
		private void Browse()
		{
			var dlgp = new OpenFileDialogParameters
			{
				DialogTitle = Lokalizacio.Instance.GetUIString("UGYFELFAJL_VALASZTAS"),
				Filter = new FilterBuilder()
					.Add("UGYFELFAJL_DOC", "*.ugyfelfajl")
					.Add("ALL_FILES", "*.*").ToString()
			};

			Services.DialogService.DialogService.Current.DisplayDialog(dlgp, BrowseFirstCallback);
		}

		private void BrowseFirstCallback(OpenFileDialogParameters p)
		{
			if (p.SelectionConfirmed)
			{
				_fileName = p.FileName;
				var dlgp = new OpenFileDialogParameters
				{
					DialogTitle = Lokalizacio.Instance.GetUIString("KULCSFAJL_VALASZTAS"),
					Filter = new FilterBuilder()
					.Add("KEY_DOC", "*.ckk")
					.Add("ALL_FILES", "*.*").ToString()

				};
				Services.DialogService.DialogService.Current.DisplayDialog(dlgp, BrowseCallback);
			}
		}

		private void BrowseCallback(OpenFileDialogParameters p)
		{
			if (p.SelectionConfirmed)
			{
				var akt = new ActivationCodeManager();

				try
				{
					// A failure reading the key file or starting the load is logged and shown as
					// an alert; later loading errors are reported by FinishLoadData.
					var key = Sickratizer.Instance.LoadFromFile(p.FileName);

					LoadData(akt, _fileName, key);
				}
				catch (Exception ex)
				{
					Logolas.Instance.Error("Nem sikerült az ügyfél fájl betöltése!", ex);
					MainWindow.Alert(Lokalizacio.Instance.GetUIString("UGYFELFAJL_BETOLTES_SIKERTELEN"));
				}
				finally
				{
					_fileName = null;
				}
			}
			else
				_fileName = null;
		}

		private void CancelDownload()
		{
			// The Download view model stays in place after cancelling, so its state text remains
			// visible until AcknowledgeError disposes it.
			_download.Cancel();
			DownloadErrorOccured = true;
		}

		private void AcknowledgeError()
		{
			DownloadInProgress = false;
			DownloadErrorOccured = false;

			// The task view model is disposed and dropped; the next successful URL lookup creates
			// a new one.
			_download.Dispose();
			_download = null;
		}

		#region Delegates

		public event EventHandler AktivaciosKodBiztositva;

		protected void OnAktivaciosKodBiztositva()
		{
			if (AktivaciosKodBiztositva != null)
				AktivaciosKodBiztositva(this, EventArgs.Empty);
		}

		#endregion

		/// <summary>
		/// Wraps a DownloadTask for binding: it mirrors the task's State and ProgressPercent,
		/// derives StatusText and IsIndeterminateState from the state, and raises DownloadCompleted
		/// when the state changes to Completed.
		/// </summary>
		public class LetoltesViewModel : ViewModelBase
		{
			private bool _isIndeterminateState;
			private int _progress;
			private DownloadState _state;
			private string _statusText;
			private DownloadTask _task;

			public LetoltesViewModel(DownloadTask task)
				: base(false)
			{
				_task = task;

				_task.StateChanged += task_StateChanged;
				_task.ProgressChanged += task_ProgressChanged;
				_task.Disposing += _task_Disposing;

				// The initial values go through the setters, so a task that is already Completed
				// (and differs from the field's default) raises DownloadCompleted inside the
				// constructor, before the outer view model can subscribe.
				State = _task.State;
				Progress = _task.ProgressPercent;
			}

			public DownloadState State
			{
				get { return _state; }
				private set
				{
					if (_state != value)
					{
						_state = value;
						OnPropertyChanged("State");
						StatusText = GetStatusText();
						UpdateIndeterminateState();

						if (_state == DownloadState.Completed)
							OnDownloadCompleted();
					}
				}
			}

			public bool IsIndeterminateState
			{
				get { return _isIndeterminateState; }
				set
				{
					if (_isIndeterminateState != value)
					{
						_isIndeterminateState = value;
						OnPropertyChanged("IsIndeterminateState");
					}
				}
			}

			#region Delegates

			public event EventHandler DownloadCompleted;

			private void OnDownloadCompleted()
			{
				if (DownloadCompleted != null)
					DownloadCompleted(this, EventArgs.Empty);
			}

			#endregion

			public string StatusText
			{
				get { return _statusText; }
				set
				{
					if (_statusText != value)
					{
						_statusText = value;
						OnPropertyChanged("StatusText");
					}
				}
			}

			public int Progress
			{
				get { return _progress; }
				set
				{
					if (_progress != value)
					{
						_progress = value;
						OnPropertyChanged("Progress");
					}
				}
			}

			public string FilePath
			{
				get { return _task.TargetPath; }
			}

			public string Key
			{
				get { return _task.Key; }
			}

			public void UpdateIndeterminateState()
			{
				// The bar is indeterminate only in NotStarted; Waiting shows a determinate bar
				// even though its status text matches NotStarted.
				IsIndeterminateState = (State == DownloadState.NotStarted);
			}

			/// <summary>
			/// States not listed here give a null status text.
			/// </summary>
			private string GetStatusText()
			{
				switch (_state)
				{
					case DownloadState.Waiting:
					case DownloadState.NotStarted:
						return Lokalizacio.Instance.GetUIString("VARAKOZAS_FAJLRA");
					case DownloadState.Downloading:
						return Lokalizacio.Instance.GetUIString("LETOLTES");
					case DownloadState.Error:
						return Lokalizacio.Instance.GetUIString("LETOLTES_HIBA");
					case DownloadState.Completed:
						return Lokalizacio.Instance.GetUIString("LETOLTES_BEFEJEZVE");
					case DownloadState.Cancelled:
						return Lokalizacio.Instance.GetUIString("LETOLTES_MEGSZAKITVA");
					default:
						return null;
				}
			}

			/// <summary>
			/// When the task disposes itself, all three handlers are removed and the reference is
			/// dropped; Cancel tolerates the null through its null-conditional call.
			/// </summary>
			private void _task_Disposing(object sender, EventArgs e)
			{
				_task.StateChanged -= task_StateChanged;
				_task.ProgressChanged -= task_ProgressChanged;
				_task.Disposing -= _task_Disposing;
				_task = null;
			}

			private void task_ProgressChanged(object sender, EventArgs e)
			{
				// Dispatcher.CurrentDispatcher belongs to whichever thread raised the event, so
				// the update runs on that raising thread.
				System.Windows.Threading.Dispatcher.CurrentDispatcher.Invoke(() => Progress = _task.ProgressPercent);
			}

			private void task_StateChanged(object sender, EventArgs e)
			{
				System.Windows.Threading.Dispatcher.CurrentDispatcher.Invoke(() => State = _task.State);
			}

			public void Cancel()
			{
				_task?.Cancel();

				// State is forced to Cancelled locally whatever the task reports, which updates
				// the status text without raising DownloadCompleted.
				State = DownloadState.Cancelled;
			}

			/// <summary>
			/// Detaches the state and progress handlers while the task is still referenced; the
			/// Disposing handler stays attached so _task_Disposing can still run.
			/// </summary>
			protected override void Dispose(bool disposing)
			{
				if (_task != null)
				{
					_task.StateChanged -= task_StateChanged;
					_task.ProgressChanged -= task_ProgressChanged;
				}
				base.Dispose(disposing);
			}
		}
	}
}
