/*
 * Records application sessions in the global database and answers who else is logged in. A session
 * starts with the machine name, an IPv4 address and the process id, gets a user name at login, and
 * stays current while LastUpdate is refreshed. Every presence query counts a session only while it
 * is active and was updated within the last 20 minutes. Cleanup marks stuck sessions inactive,
 * deletes week-old ones, saves once through the context and returns the ids of inactive sessions.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Cimiratkitolto.Model;



namespace Cimiratkitolto.DataRepository
{
    internal class SessionRepository : ISessionRepository
    {
        private readonly IGlobalDbContextHandle _ctx;
        private readonly GlobalRepositoryBase<SessionEntity> _sessionRepo;
        private ILockRepository _globalLockRepo;

        public SessionRepository(IGlobalDbContextHandle ctx)
        {
            _ctx = ctx;
            _sessionRepo = new GlobalRepositoryBase<SessionEntity>(ctx);
            _globalLockRepo = new LockRepository(ctx);
        }

        /// <summary>
        /// The cut-off is 20 minutes before now. A LastUpdate after it counts as fresh in the
        /// presence queries, and one at or before it makes an active session stuck.
        /// </summary>
        private DateTime SessionTimeout
        {
            get { return DateTime.Now.AddMinutes(-20); }
        }

        SessionEntity ISessionRepository.SessionStart()
        {
            var result = new SessionEntity
            {
                GepNev = Environment.MachineName,
                IpCim = LocalIPAddress(),
                Created = DateTime.Now,
                LastUpdate = DateTime.Now,
                IsAktiv = true,
                PId = Process.GetCurrentProcess().Id.ToString(),
            };
            _sessionRepo.Insert(result);
            return result;
        }

        /// <summary>
        /// Writes the same name and timestamp to the caller's object and to the stored entity so
        /// the two stay equal. Returns false, changing nothing, when no stored session has that id.
        /// </summary>
        bool ISessionRepository.LoginUser(SessionEntity currentSession, string userName)
        {
            var currentSessionEntity = _sessionRepo.SingleOrDefault(s => s.Id == currentSession.Id);

            if (currentSession != null && currentSessionEntity != null)
            {
                currentSession.UserName = userName;
                currentSession.LastUpdate = DateTime.Now;

                currentSessionEntity.UserName = userName;
                currentSessionEntity.LastUpdate = currentSession.LastUpdate;

                return true;
            }

            return false;
        }

        /// <summary>
        /// Stuck sessions are closed before old ones are deleted, and a single SaveChanges covers
        /// both steps. Deletion goes by creation time, so a session created more than 7 days ago is
        /// removed even if it is still active.
        /// </summary>
        IList<long> ISessionRepository.SessionTisztitas()
        {
            var minutes = DateTime.Now;
            var sessionTorlesDatum = minutes.AddDays(-7);

            foreach (var session in getBeragadtSessionok())
            {
                session.LastUpdate = DateTime.Now;
                session.IsAktiv = false;

            }
            foreach (var session in _sessionRepo.Find(s => s.Created < sessionTorlesDatum))
            {
                _sessionRepo.Delete(session, session.Id);
            }
            _ctx.get().SaveChanges();    
            return ((ISessionRepository)this).GetLezartSessions();
        }

        IList<long> ISessionRepository.GetLezartSessions()
        {
            return
                _sessionRepo.Find(sessionEntity => sessionEntity.IsAktiv == false)
                    .Select(selectedEntity => selectedEntity.Id)
                    .ToList();
        }

        /// <summary>
        /// An unknown id is ignored. The session is only marked inactive, not deleted, so
        /// GetLezartSessions will list it.
        /// </summary>
        void ISessionRepository.SessionEnd(long sessionId)
        {
            var session = _sessionRepo.SingleOrDefault(s => s.Id == sessionId);
            if (session != null)
            {
                session.LastUpdate = DateTime.Now;
                session.IsAktiv = false;
            }

        }

        /// <summary>
        /// Refreshing LastUpdate keeps the session inside the 20-minute window. An unknown id is
        /// ignored.
        /// </summary>
        void ISessionRepository.UpdateSession(long sessionId)
        {
            var session = _sessionRepo.SingleOrDefault(s => s.Id == sessionId);
            if (session != null)
            {
                session.LastUpdate = DateTime.Now;

            }
        }

        /// <summary>
        /// Only active, fresh sessions with a non-empty user name count. A user with several
        /// sessions appears once.
        /// </summary>
        public List<string> GetBejelentkezettFelhasznalok()
        {
            var result = _sessionRepo.Find(s => s.IsAktiv && s.LastUpdate > this.SessionTimeout && !String.IsNullOrEmpty(s.UserName)).Select(s => s.UserName).Distinct().ToList();
            return result;
        }

        /// <summary>
        /// Works like GetBejelentkezettFelhasznalok but leaves out the given session. The same user
        /// name still appears if it is active in another session.
        /// </summary>
        public List<string> GetMasBejelentkezettFelhasznalok(long sessionId)
        {
            var result =
                _sessionRepo.Find(s => s.IsAktiv && s.LastUpdate > this.SessionTimeout && s.Id != sessionId  && !String.IsNullOrEmpty(s.UserName)).Select(s => s.UserName)
                    .Distinct()
                    .ToList();
            return result;
        }

        /// <summary>
        /// Counts every active, fresh session, named or not, and needs more than one, so a single
        /// such session gives false.
        /// </summary>
        public bool VanMasBejelentkezettFelhasznalo()
        {
            return _sessionRepo.Find(s => s.IsAktiv && s.LastUpdate > this.SessionTimeout).Count() > 1;
        }

        /// <summary>
        /// Looks for the same user name in another active, fresh session.
        /// </summary>
        public bool VanMasEbbeACegbeBejelentkezettFelhasznalo(string username, long sessionId)
        {
            return _sessionRepo.Find(s => s.IsAktiv && s.LastUpdate > this.SessionTimeout && s.Id != sessionId && s.UserName == username ).Any();
        }

        /// <summary>
        /// A non-numeric id counts as not running. Only processes on this machine are scanned.
        /// </summary>
        private bool ProcessFut(string ProcessId)
        {
            int iPid;
            bool bFuthat = false;
            if (int.TryParse(ProcessId, out iPid))
            {
                bFuthat = Process.GetProcesses().Any(a => a.Id == iPid);
            }
            return bFuthat;
        }

        /// <summary>
        /// Keeps the last IPv4 address in the host's list, skips IPv6 addresses, and returns an
        /// empty string when there is no IPv4 address.
        /// </summary>
        public string LocalIPAddress()
        {
            string IPAddress = "";
            IPHostEntry Host = Dns.GetHostEntry(Dns.GetHostName());
            foreach (IPAddress ip in Host.AddressList)
            {
                if (ip.AddressFamily == AddressFamily.InterNetwork)
                {
                    IPAddress = ip.ToString();
                }
            }

            return IPAddress;
        }
        /// <summary>
        /// The process check applies only to sessions from this machine, because a process id from
        /// another machine cannot be looked up here.
        /// </summary>
        IList<SessionEntity> getBeragadtSessionok()
        {
            // Session aktív van, és csak ha nem futó processzhez tartozik vagy legutolsó igazolt működése rég volt, akkor beragadt
            return _sessionRepo
                .Find(s => s.IsAktiv)
                .Where(sessionEntity => sessionEntity.LastUpdate <= this.SessionTimeout || (sessionEntity.GepNev == Environment.MachineName && !ProcessFut(sessionEntity.PId)))
                .ToList();
        }



    }
}
