/*
 * Keeps one process-wide list of download tasks, creates and starts them, and tracks how many of
 * them are in progress. Each task's StateChanged and Disposing events feed back into the manager.
 * The manager then recounts the in-progress tasks and raises FolyamatbanChanged and
 * VanLetoltesChanged only when the count or the yes/no flag changes. TaskAdded and TaskRemoved
 * report changes to list membership. State changes are set on a task's worker thread or on its web
 * client's callback, so the manager's events can be raised on those threads.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Logic.Download
{
	public class DownloadManager
	{
		private static readonly DownloadManager _instance = new DownloadManager();

		private readonly SyncronizedDownloadTaskList _downloadTaskList = new SyncronizedDownloadTaskList();

		private int _folyamatban;
		private bool _vanLetoltes;

		private DownloadManager()
		{
		}

		public static DownloadManager Instance
		{
			get { return _instance; }
		}

		public int Folyamatban
		{
			get
			{
				return _folyamatban;
			}
			private set
			{
				// Raises the event only on a real change, so a recount that gives the same number
				// stays silent.
				if (_folyamatban != value)
				{
					_folyamatban = value;
					OnFolyamatbanChanged();
				}
			}
		}

		public bool VanLetoltes
		{
			get
			{
				return _vanLetoltes;
			}
			private set
			{
				if (_vanLetoltes != value)
				{
					_vanLetoltes = value;
					OnVanLetoltesChanged();
				}
			}
		}


		public List<DownloadTask> Tasks
		{
			get
			{
				return _downloadTaskList.GetAll();
			}
		}


		/// <summary>
		/// Creates the target folder if needed and builds the task with credentials from
		/// configuration, which are null if none are configured. The handlers are attached before
		/// the task is added and started, so the first state change from the worker thread is
		/// already counted.
		/// </summary>
		public DownloadTask NewDownloadTask(DownloadType type, string uriString, string targetFolder, string keyPath)
		{
			if (!Directory.Exists(targetFolder))
			{
				Directory.CreateDirectory(targetFolder);
			}

			var task = new DownloadTask(type, uriString, targetFolder, keyPath,
				BejelentkezesiAdatok.createBejelentkezesiAdatok());
			task.Disposing += task_Disposing;
			task.StateChanged += task_StateChanged;
			AddTask(task);
			task.Start();
			return task;
		}

		private void task_StateChanged(object sender, EventArgs e)
		{
			UpdateFolyamatban();
		}

		private void task_Disposing(object sender, EventArgs e)
		{
			// Removes the task only when the sender is a DownloadTask. The recount runs in every
			// case.
			var task = sender as DownloadTask;
			if (task != null)
			{
				RemoveTask(task);
			}
			UpdateFolyamatban();
		}

		public void CancelAll()
		{
			// Each Cancel disposes its task, which raises Disposing and so removes the task from
			// the list through task_Disposing.
			foreach (var task in _downloadTaskList.GetAll())
			{
				task.Cancel();
			}
		}


		private void UpdateFolyamatban()
		{
			// Example: two tasks in progress give Folyamatban 2 and VanLetoltes true. When both
			// end, the values become 0 and false, and each event is raised once.
			Folyamatban = _downloadTaskList.GetNumberOfInprogressTask();
			VanLetoltes = Folyamatban > 0;
		}

		#region Events

		public event EventHandler FolyamatbanChanged;
		private void OnFolyamatbanChanged()
		{
			if (FolyamatbanChanged != null)
			{
				FolyamatbanChanged(this, EventArgs.Empty);
			}
		}

		public event EventHandler VanLetoltesChanged;
		private void OnVanLetoltesChanged()
		{
			if (VanLetoltesChanged != null)
			{
				VanLetoltesChanged(this, EventArgs.Empty);
			}
		}

		#endregion

		#region TaskList

		public DownloadTask GetTask(DownloadType type)
		{
			return _downloadTaskList.GetTaskByDownloadType(type);
		}

		public bool HasTask(DownloadType type)
		{
			return _downloadTaskList.HasTaskByDownloadType(type);
		}

		private void RemoveTask(DownloadTask task)
		{
			var removed = _downloadTaskList.RemoveTask(task);
			// TaskRemoved is raised only if the list really held the task, so a second Disposing
			// for the same task does not report it twice.
			if (removed)
			{
				OnTaskRemoved(new TaskEventArgs(task));
			}
		}

		private void AddTask(DownloadTask task)
		{
			_downloadTaskList.AddTask(task);
			OnTaskAdded(new TaskEventArgs(task));
		}



		#endregion

		#region EventSupport

		public event EventHandler<TaskEventArgs> TaskAdded;
		private void OnTaskAdded(TaskEventArgs e)
		{
			if (TaskAdded != null)
			{
				TaskAdded(this, e);
			}
		}


		public event EventHandler<TaskEventArgs> TaskRemoved;
		private void OnTaskRemoved(TaskEventArgs e)
		{
			if (TaskRemoved != null)
			{
				TaskRemoved(this, e);
			}
		}

		#endregion
	}

	public class TaskEventArgs : EventArgs
	{
		public TaskEventArgs(DownloadTask task)
		{
			Task = task;
		}

		public DownloadTask Task { get; private set; }
	}
}
