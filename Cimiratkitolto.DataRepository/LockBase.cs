using System;
using System.Diagnostics;
using System.Linq;
using System.Text;
using Cimiratkitolto.DataRepository.Common;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Records what one successful acquire inserted, so ReleaseLock can remove exactly those rows
    /// from the same database.
    /// </summary>
    public class LockHandle
    {
        public LockHandle(IOrderedEnumerable<Model.LockEntity> latchek, bool localDb)
        {
            AquiredDateTime = DateTime.Now;
            // This is a deferred query over the list built in AddLock; enumerating it again
            // re-sorts that same list.
            LockEntitasok = latchek;
            LocalDb = localDb;
        }

        public DateTime AquiredDateTime { get; private set; }
        public IOrderedEnumerable<Model.LockEntity> LockEntitasok;
        public bool LocalDb { get; private set; }
    }

    public struct LatchNameParam
    {
        public string Name;
        public string Param;
        public LatchNameParam(string name, string param)
        {
            Name = name;
            Param = param;
        }
    }

    /// <summary>
    /// One named set of latches taken and released together. An instance holds at most one handle
    /// at a time; acquiring twice or releasing when not held throws.
    /// </summary>
    public class LockBase : ILock, IDisposable
    {
        public enum LockType
        {
            Local,
            Global
        }

        private readonly LatchNameParam[] _exclusive;
        private readonly LatchNameParam[] _nonexclusive;

        private readonly string _publicNameForDebug;
        private readonly LockType _type;

        private string _aquiredStackTrace = "";
        private LockHandle _lockHandle;

        private bool disposed;

        public LockBase(string publikusLockNev, LockType type, LatchNameParam[] exclusive, LatchNameParam[] nonexclusive)
        {
            // At least one latch of either kind is required, matching the empty-lock check in
            // LockManager.AddLock.
            if (exclusive == null || exclusive.Length == 0)
            {
                if (nonexclusive == null || nonexclusive.Length == 0)
                    throw new ApplicationException("LockBase: nincs megadva latch!");
            }

            if (String.IsNullOrEmpty(publikusLockNev))
                throw new ApplicationException("LockBase: nincs megadva publikus név!");

            _exclusive = exclusive;
            _nonexclusive = nonexclusive;
            _type = type;
            _publicNameForDebug = publikusLockNev;
        }

        #region ILock Members

        bool ILock.aquire()
        {
            if (_lockHandle != null)
                raiseError("aquire");

            // A null handle means the latches could not be taken; the caller gets false and may
            // try again later.
            _lockHandle = LockManager.AddLock(_type, _exclusive, _nonexclusive);
            logAquire();
            return (_lockHandle != null);
        }

        bool ILock.release()
        {
            if (_lockHandle == null)
                raiseError("release");

            // The handle is cleared even when removal reports failure, so this instance can be
            // acquired again.
            bool release = LockManager.ReleaseLock(_lockHandle);

            logRelease();
            _lockHandle = null;
            return release;
        }

        #endregion

        public bool isLocked()
        {
            return _lockHandle != null;
        }

        /// <summary>
        /// Builds a log line listing application frames from the outermost caller inward, skipping
        /// frame 0 and framework frames.
        /// </summary>
        private string getStackTrace(string command)
        {
            StringBuilder msg = new StringBuilder();
            StackFrame[] stackFrames = new StackTrace().GetFrames();

            msg.Append("--Lockolás: ");
            msg.Append(command);
            msg.Append("  [  ");
            msg.Append(_publicNameForDebug);
            msg.Append("]  ");
            for (int i = stackFrames.Length - 1; i >= 0; i--)
            {
                var sf = stackFrames[i];

                var method = sf.GetMethod();
                // Frames of dynamic methods can have a null DeclaringType; those are skipped.
                if (method != null && method.DeclaringType != null && method.DeclaringType.FullName != null
                    && method.DeclaringType.FullName.StartsWith("Cimiratkitolto") && i > 0)
                {
                    msg.Append(method.DeclaringType.FullName);
                    msg.Append(".");
                    msg.Append(method.Name);
                    msg.Append("() => ");
                }
            }

            return msg.ToString();
        }
        private void raiseError(string errorString)
        {
            string msg = "Lockolás hiba! " + errorString;

            Logolas.Instance.Error(errorString);

            // Logs where the current lock was taken, to trace who still holds it when acquire or
            // release is misused.
            if (!String.IsNullOrEmpty(_aquiredStackTrace))
            {
                Logolas.Instance.Error("############################");
                Logolas.Instance.Error("Itt lett eredetileg lockolva:");
                Logolas.Instance.Error(_aquiredStackTrace);
                Logolas.Instance.Error("############################");
            }
            throw new ApplicationException(msg);
        }

        private void logAquire()
        {
            // Saved so a later misuse can report where this lock was taken.
            if (_lockHandle != null)
            {
                _aquiredStackTrace = getStackTrace("aquire");
                Logolas.Instance.Info(_aquiredStackTrace);
            }
            if (_lockHandle == null)
            {
                Logolas.Instance.Info("Lockot nem kaptam meg!");
                Logolas.Instance.Info(getStackTrace("aquire"));
            }
        }

        private void logRelease()
        {
            // Runs before the handle is cleared, so a successful release takes this branch.
            if (_lockHandle != null)
            {
                _aquiredStackTrace = "";
                Logolas.Instance.Info(getStackTrace("release"));
            }

            if (_lockHandle == null)
            {
                Logolas.Instance.Info("Nincs mit feloldanom!");
                Logolas.Instance.Info(getStackTrace("release"));
            }
        }

        #region

        /// <summary>
        /// Implement IDisposable.
        /// Do not make this method virtual.
        /// A derived class should not be able to override this method.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }


        /// <summary>
        /// Dispose(bool disposing) executes in two distinct scenarios.
        /// If disposing equals true, the method has been called directly
        /// or indirectly by a user's code. Managed and unmanaged resources
        /// can be disposed.
        /// If disposing equals false, the method has been called by the 
        /// runtime from inside the finalizer and you should not reference 
        /// other objects. Only unmanaged resources can be disposed.
        /// </summary>
        /// <param name="disposing">is called or not</param>
        protected virtual void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!disposed)
            {
                // If disposing equals true, release the held lock.
                if (disposing && _lockHandle != null)
                {
                    (this as ILock).release();
                }

                // Cleared also on the finalizer path; the database rows then remain until removed
                // some other way.
                _lockHandle = null;

                // Note disposing has been done.
                disposed = true;
            }
        }

        #endregion
    }
}
