/*
 * Stores LockEntity rows: adds a batch, removes one by entity or by type, and clears a session's
 * locks.
 */
using Cimiratkitolto.Model;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface ILockRepository
    {
        bool AddLock(IEnumerable<LockEntity> lockok);
        bool RemoveLock(LockEntity LockEntity);
        bool RemoveLockByTipus(LockEntity LockEntity);
        void ReleaseAllLocksForSession(long sessionId);
    }

}
