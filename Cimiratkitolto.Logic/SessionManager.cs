/*
 * Keeps the single session of this process in the global database and manages the locks that
 * belong to sessions. StartSession clears closed sessions, opens a new one, publishes it to
 * LockManager and takes the login lock; a timer then calls UpdateSession for it every five
 * minutes. LoginUser binds a user name to that session, and EndSession stops the timer and ends
 * the session. Locks of closed sessions are released first in the global and then in the local
 * database. All state lives in the one shared instance.
 */
#region

using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

#endregion

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// SessionManager osztály deklarációja
    /// </summary>
    public class SessionManager
    {
        /// <summary>
        /// Singleton példány (readonly)
        /// </summary>
        private static readonly SessionManager _instance = new SessionManager();

        /// <summary>
        /// Null while no session is open; StartSession, its failed-lock path and EndSession set
        /// LockManager.Session to the same value.
        /// </summary>
        private SessionEntity _CurrentSession;

        private Timer _timer;

        /// <summary>
        /// Singleton példány getter
        /// </summary>
        public static SessionManager Instance
        {
            get { return _instance; }
        }

        public SessionEntity CurrentSession
        {
            get { return _CurrentSession; }
        }

        private void TimerHandler(Object stateInfo)
        {
            // With no session, the update is still sent, with id 0.
            long sessionId = 0;
            if (this.CurrentSession != null)
                sessionId = this.CurrentSession.Id;

            // Failures are only logged, because an unhandled exception in a System.Threading.Timer
            // callback would terminate the process.
            try
            {
                using (UnitOfWorkGlobalDb unitOfWork = new UnitOfWorkGlobalDb())
                {
                    unitOfWork.SessionRepo.UpdateSession(sessionId);
                    unitOfWork.Commit();
                }
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("TimerHandler - UpdateSession", ex);
            }
        }

        private void SessionTisztitas(UnitOfWorkGlobalDb globalDb)
        {
            // Gets the ids of sessions the repository reports as closed and releases their locks
            // before committing.
            IList<long> lezartSessionok = globalDb.SessionRepo.SessionTisztitas();            
            LockTorles(lezartSessionok, globalDb);
            globalDb.Commit();
        }

        private ILock LoginLockAquire(UnitOfWorkGlobalDb globalDb)
        {
            // Returns the lock only if aquire succeeds, otherwise null.
            ILock loginLock = LockManager.createLoginLock();
            if (loginLock.aquire())
                return loginLock;
            return null;
        }

        public ILock StartSession()
        {            
            ILock loginLock = null;
            // A second call while a session is open does nothing and returns null.
            if (_CurrentSession != null)
            {
                return loginLock;
            }
            using (UnitOfWorkGlobalDb globalDb = new UnitOfWorkGlobalDb())
            {
                SessionTisztitas(globalDb);
                SessionEntity sessionEntity = globalDb.SessionRepo.SessionStart();
                // The new session is committed and handed to LockManager before the login lock is
                // requested.
                globalDb.Commit();
                _CurrentSession = sessionEntity;
                LockManager.Session = _CurrentSession;
                loginLock = LoginLockAquire(globalDb);
                // When the login lock cannot be taken, the session is ended and both references
                // are cleared, and the caller gets null just as for an already open session.
                if (loginLock == null)
                {
                    globalDb.SessionRepo.SessionEnd(CurrentSession.Id);
                    _CurrentSession = null;
                    LockManager.Session = null;                    
                    return null;
                }
                // Due time and period are both 300000 ms, so the first update comes five minutes
                // after start.
                _timer = new Timer(TimerHandler, null, 300000, 300000); // 5 perc
            }
            return loginLock;
        }

        public bool LoginUser(string userName)
        {
            IList<long> lezartSessionok;
            using (UnitOfWorkGlobalDb globalDb = new UnitOfWorkGlobalDb())
            {
                // Commits only on success. The locks of closed sessions are then released in the
                // local database on a background task, so this method returns without waiting for
                // it.
                bool loginOk = globalDb.SessionRepo.LoginUser(CurrentSession, userName);
                if (loginOk)
                {
                    globalDb.Commit();
                    lezartSessionok = globalDb.SessionRepo.GetLezartSessions();
                    Task.Factory.StartNew(() => 
                    {
                        LockTorlesLocal(lezartSessionok);
                    });
                }
                return loginOk;
            }
        }

        public void EndSession()
        {
            if (_timer != null)
            {
                // Dispose with a wait handle signals once any running TimerHandler has finished,
                // so no update can run after the session is cleared below.
                ManualResetEvent waitHandle = new ManualResetEvent(false);
                _timer.Dispose(waitHandle);
                waitHandle.WaitOne();
                _timer = null;
            }
            if (CurrentSession == null)
            {
                Logolas.Instance.Error("EndSession: nincs is bejeletkezve!");
                return;
            }
            using (UnitOfWorkGlobalDb globalDb = new UnitOfWorkGlobalDb())
            {
                globalDb.SessionRepo.SessionEnd(CurrentSession.Id);              
                IList<long> sessionIdk = globalDb.SessionRepo.SessionTisztitas();
                // The current session's id is added so its own locks are released together with
                // those of cleaned-up sessions; LockTorles also commits.
                sessionIdk.Add(CurrentSession.Id);
                LockTorles(sessionIdk, globalDb);
                _CurrentSession = null;
                LockManager.Session = null;
            } 
        }

        private void LockTorlesLocal(IList<long> sessionIdk)
        {
            try
            {
                // Local locks are touched only when an application object with a current user
                // exists and its local database file is present; otherwise nothing happens.
                if (Application.Current != null && Application.Current.AktualisFelhasznalo != null
                    && System.IO.File.Exists(Application.Current.LokalisAdatbazisFajl))
                {
                    using (UnitOfWorkLocalDb localDb = new UnitOfWorkLocalDb())
                    {
                        foreach (long sessionId in sessionIdk)
                        {
                            localDb.LockRepo.ReleaseAllLocksForSession(sessionId);
                        }
                        localDb.Commit();
                    }
                }
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Locktorles - lokális", ex);
            }
        }

        private void LockTorles(IList<long> sessionIdk, UnitOfWorkGlobalDb unitOfWorkGlobalDb)
        {            
            try
            {
                // A failure in the global release is logged, and the local release below still
                // runs.
                foreach (long sessionId in sessionIdk)
                {
                    unitOfWorkGlobalDb.LockRepo.ReleaseAllLocksForSession(sessionId);
                }
                unitOfWorkGlobalDb.Commit();
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Locktorles - globális", ex);
            }
            LockTorlesLocal(sessionIdk);
        }

        public List<string> GetBejelentkezettFelhasznalok()
        {
            using (UnitOfWorkGlobalDb globalDb = new UnitOfWorkGlobalDb())
            {
                return globalDb.SessionRepo.GetBejelentkezettFelhasznalok();
            }
        }

        public List<string> GetMasBejelentkezettFelhasznalok()
        {
            // Without a session, id 0 is passed.
            long sessionId = (this.CurrentSession == null) ? 0 : this.CurrentSession.Id;
            using (UnitOfWorkGlobalDb globalDb = new UnitOfWorkGlobalDb())
            {
                return globalDb.SessionRepo.GetMasBejelentkezettFelhasznalok(sessionId);
            }
        }

        public bool VanMasBejelentkezettFelhasznalo()
        {
            using (UnitOfWorkGlobalDb globalDb = new UnitOfWorkGlobalDb())
            {
                return globalDb.SessionRepo.VanMasBejelentkezettFelhasznalo();
            }
        }

        public bool VanMasEbbeACegbeBejelentkezettFelhasznalo()
        {
            // Without a session, the answer is false and no query is made.
            if (CurrentSession == null)
            {
                return false;
            }
            using (UnitOfWorkGlobalDb globalDb = new UnitOfWorkGlobalDb())
            {
                return globalDb.SessionRepo.VanMasEbbeACegbeBejelentkezettFelhasznalo(CurrentSession.UserName, CurrentSession.Id);
            }
        }
    }
}
