/*
 * Downloads one file from a URI into a target folder on its own background thread. Start runs the
 * worker. The worker first checks the URI with HEAD requests until it answers or the retry limit
 * is reached. It then starts an asynchronous download, whose progress and completion events update
 * ProgressPercent and State. Each change of State raises StateChanged, which DownloadManager uses
 * to recount active tasks. Cancel or Dispose raises Disposing, aborts the worker thread, and
 * cancels and disposes the web client.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Threading;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Logic.Download
{
	public class DownloadTask : IDisposable
	{
		private readonly CikWebClient _client;
		private readonly Thread _thread;
		private readonly DownloadType _type;
		private int _progress;
		private DownloadState _state;
		private string uriString;

		private readonly string fileName;
		private readonly string keyPath;
		private readonly string targetPath;
		private readonly Uri uri;


		public DownloadTask(DownloadType type, string uriString, string targetFolder, string keyPath, BejelentkezesiAdatok bejelentkezesiAdatok)
		{
			if (uriString == null)
			{
				throw new ArgumentNullException("uri", "Az URI megadása kötelező!");
			}

			if (uriString == String.Empty)
			{
				throw new ArgumentOutOfRangeException("uri", "Üres URI!");
			}

			if (targetFolder == null)
			{
				throw new ArgumentNullException("targetFolder", "A célkönyvtár megadása kötelező!");
			}

			if (!Directory.Exists(targetFolder))
			{
				try
				{
					Directory.CreateDirectory(targetFolder);
				}
				catch (Exception e)
				{
					throw new ArgumentOutOfRangeException("targetFolder", e, "A célkönyvtár érvénytelen!");
				}
			}

			try
			{
				this.uriString = uriString;
				uri = new Uri(this.uriString);
				fileName = Path.GetFileName(uri.LocalPath);
			}
			catch (Exception e)
			{
				throw new ArgumentOutOfRangeException("uri", e, "Érvénytelen URI!");
			}

			targetPath = Path.Combine(targetFolder, fileName);
			this.keyPath = keyPath;

			_client = new CikWebClient();
			// Credentials are set only when a non-empty user name is given. Otherwise the client
			// sends none.
			if (bejelentkezesiAdatok != null && !String.IsNullOrEmpty(bejelentkezesiAdatok.FelhasznaloNev))
			{
				_client.Credentials = new NetworkCredential(bejelentkezesiAdatok.FelhasznaloNev, bejelentkezesiAdatok.Jelszo);
			}
			_thread = new Thread(ThreadWork);
			// As a background thread, it does not keep the process alive when the process exits.
			_thread.IsBackground = true;
			_type = type;
		}

		public string TargetPath
		{
			get { return targetPath; }
		}

		public string Key
		{
			get
			{
				// Loaded from the file at keyPath through Sickratizer on every read. It is not
				// cached.
				return Sickratizer.Instance.LoadFromFile(keyPath);
			}
		}

		public DownloadType Type
		{
			get { return _type; }
		}

		public DownloadState State
		{
			get
			{
				return _state;
			}
			private set
			{
				// StateChanged fires only when the state really changes, so setting the same state
				// twice raises nothing.
				if (_state != value)
				{
					_state = value;
					OnStateChanged();
				}
			}
		}

		public int ProgressPercent
		{
			get { return _progress; }
			private set
			{
				if (_progress != value)
				{
					_progress = value;
					OnProgressChanged();
				}
			}
		}

		#region Events

		public event EventHandler StateChanged;
		private void OnStateChanged()
		{
			if (StateChanged != null)
			{
				StateChanged(this, EventArgs.Empty);
			}
		}

		public event EventHandler ProgressChanged;
		private void OnProgressChanged()
		{
			if (ProgressChanged != null)
			{
				ProgressChanged(this, EventArgs.Empty);
			}
		}
		#endregion



		/// <summary>
		/// Can be called only once, because Thread.Start throws on a thread that has already been
		/// started.
		/// </summary>
		public void Start()
		{
			_thread.Start();
		}

		private void ThreadWork()
		{
			try
			{
				try
				{
					Verify();
				}
				catch (TimeoutException)
				{
					Logolas.Instance.ErrorFormat("Nem sikerült az {0} állomány letöltése a szerverről.", fileName);
					State = DownloadState.Error;
					return;
				}

				try
				{
					// Download only starts the asynchronous transfer, so this thread ends soon
					// after. The final state is set later, in the client's completion handler.
					Download();
				}
				catch (Exception ex)
				{
					Logolas.Instance.Error("Váratlan hiba történt a letöltés során!", ex);
					State = DownloadState.Error;
				}
			}
			catch (ThreadAbortException)
			{
				// Reached when Dispose aborts this thread, for example during one of the sleeps in
				// Verify. The client is cancelled and the state becomes Cancelled.
				SafeClientCancelAsync(_client);
				State = DownloadState.Cancelled;

			}

		}

		private void Download()
		{
			State = DownloadState.Downloading;
			// Must be false so that CikWebClient sends a real GET for the file body.
			_client.DownloadHeadOnly = false;
			_client.DownloadFileCompleted += _client_DownloadFileCompleted;
			_client.DownloadProgressChanged += _client_DownloadProgressChanged;
			_client.DownloadFileAsync(uri, targetPath);
		}

		private void _client_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
		{
			ProgressPercent = e.ProgressPercentage;
		}

		private void _client_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
		{
			_client.DownloadFileCompleted -= _client_DownloadFileCompleted;
			_client.DownloadProgressChanged -= _client_DownloadProgressChanged;
			// An error takes priority over cancellation. Only a run with neither an error nor a
			// cancellation counts as Completed.
			if (e.Error != null)
			{
				State = DownloadState.Error;
			}
			else if (e.Cancelled)
			{
				State = DownloadState.Cancelled;
			}
			else
			{
				State = DownloadState.Completed;
			}
		}


		private void Verify()
		{
			State = DownloadState.Waiting;
			// Each failed HEAD request is retried after a 10 s sleep. Example: 240 failures mean
			// about 40 minutes of sleeping, plus up to 10 s per request, before the
			// TimeoutException.
			_client.DownloadHeadOnly = true;
			var repeat = 0;
			while (repeat < 240)
			{
				try
				{
					_client.DownloadFile(uri, targetPath);
					return;
				}
				catch (Exception)
				{
					repeat++;

					Thread.Sleep(10000);
				}
			}
			throw new TimeoutException();
		}

		public void Cancel()
		{
			// State is set before Dispose, so StateChanged reports Cancelled before the Disposing
			// handlers remove the task.
			State = DownloadState.Cancelled;
			Dispose();
		}

		public void Dispose()
		{
			// Exceptions from the handlers are logged and swallowed, so the thread abort and
			// client cancel below still run.
			try
			{
				if (Disposing != null)
				{
					Disposing(this, EventArgs.Empty);
				}
			}
			catch (Exception ex)
			{
				Logolas.Instance.Error(String.Format("Hiba történt a DownloadTask Disposing eseménykezelőjében. Letöltendő állomány: {0}", uriString), ex);
			}
			SafeThreadAbort(_thread);
			SafeClientCancelAsync(_client);
		}

		private void SafeClientCancelAsync(CikWebClient client)
		{
			try
			{
				if (client != null)
				{
					// CancelAsync is called only while a transfer is running. The client is
					// disposed in either case.
					if (client.IsBusy)
					{
						client.CancelAsync();
					}
					client.Dispose();
				}
			}
			catch(Exception ex)
			{
				Logolas.Instance.Error(String.Format("Hiba a CikWebClient objektum async letöltés művelet megszakítása közben. Letöltendő állomány: {0}", uriString), ex);
			}
		}

		private void SafeThreadAbort(Thread thread)
		{
			if (thread != null)
			{
				// Only a thread that is still running is aborted. A failed abort is logged.
				if (thread.IsAlive)
				{
					try
					{
						thread.Abort();
					}
					catch (Exception ex)
					{
						Logolas.Instance.Error(String.Format("Hiba a letltő szál leállítása közben. Letöltendő állomány: {0}", uriString), ex);
					}
				}
			}
		}

		public event EventHandler Disposing;
	}
}
