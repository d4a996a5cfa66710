/*
 * Session handling: start, user login, end, refresh and cleanup, plus queries about other
 * logged-in users, in general or for one company and session.
 */
using Cimiratkitolto.Model;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface ISessionRepository
    {
        SessionEntity SessionStart();
        bool LoginUser(SessionEntity currentSession, string UserName);
        void SessionEnd(long sessionId);
        /// <summary>
        /// SessionTisztitas and GetLezartSessions return session ids as lists of long rather than
        /// entities.
        /// </summary>
        IList<long> SessionTisztitas();
        IList<long> GetLezartSessions();
        void UpdateSession(long sessionId);
        List<string> GetBejelentkezettFelhasznalok();
        List<string> GetMasBejelentkezettFelhasznalok(long sessionId);
        bool VanMasBejelentkezettFelhasznalo();
        bool VanMasEbbeACegbeBejelentkezettFelhasznalo(string username, long sessionId);

    }
}
