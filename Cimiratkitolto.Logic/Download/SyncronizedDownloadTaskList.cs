/*
 * Keeps a list of download tasks that several threads may query and change. Every public method
 * takes the same lock object around its one list operation, so each add, remove, lookup or count
 * sees the list in a consistent state.
 */
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.Logic.Download
{
  public class SyncronizedDownloadTaskList
  {

    #region Fields

    private readonly List<DownloadTask> _tasks = new List<DownloadTask>();
    private readonly object _syncLock = new object();

    #endregion

    #region Public Methods 

    public bool HasTaskByDownloadType(DownloadType type)
    {
      lock (_syncLock)
        return _tasks.Any(t => t.Type == type);
    }

    public void AddTask(DownloadTask task)
    {
      lock (_syncLock)
        _tasks.Add(task);
    }

    public bool RemoveTask(DownloadTask task)
    {
      lock (_syncLock)
        return _tasks.Remove(task);
    }

    public DownloadTask GetTaskByDownloadType(DownloadType type)
    {
      lock (_syncLock)
        return _tasks.FirstOrDefault(t => t.Type == type);
    }

    public int GetNumberOfInprogressTask()
    {
      lock (_syncLock)
        return _tasks.Count(t => t.State == DownloadState.Downloading || t.State == DownloadState.Waiting);
    }

    public List<DownloadTask> GetAll()
    {
      // Returns a copy so the caller can enumerate it after the lock is released while other
      // threads keep changing the list.
      lock (_syncLock)
        return _tasks.ToList();
    }

    #endregion

  }
}
