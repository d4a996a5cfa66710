/*
 * Stores named locks as rows in a LOCK table and checks for conflicting rows before inserting new
 * ones. The constructor that is called decides whether the repository works against the current
 * user's local data file or the shared global file, and records the choice in bLocal. The batch
 * AddLock opens its own SQLite connection and transaction, reuses one prepared insert command, and
 * calls the private AddLock for each entity; the first conflict rolls back the whole batch. The
 * remove methods use the generic repository instead. When LockManager.IsMultiUserEnabled is false,
 * each public method skips the database, and the bool ones return true.
 */
namespace Cimiratkitolto.DataRepository
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Data.SQLite;
    using log4net;
    using System.Threading;
    using System.Data;
    using Cimiratkitolto.Model;

    internal class LockRepository : ILockRepository
    {
        /// <summary>
        /// Generic repository used by the remove methods; its local or global variant matches the
        /// constructor that created it.
        /// </summary>
        private readonly RepositoryBase2<LockEntity> _lockRepo;
        private IDbContextHandle _ctx;
        /// <summary>
        /// Chooses which database file the batch AddLock opens; only the constructors set it.
        /// </summary>
        private readonly bool bLocal;

        public LockRepository(ILocalDbContextHandle ctx)
        {
            _ctx = ctx;

            _lockRepo = new LocalRepositoryBase<LockEntity>(ctx);

            bLocal = true;
        }

        public LockRepository(IGlobalDbContextHandle ctx)
        {
            _ctx = ctx;

            _lockRepo = new GlobalRepositoryBase<LockEntity>(ctx);

            bLocal = false;
        }

        public bool AddLock(IEnumerable<LockEntity> lockok)
        {

            if (LockManager.IsMultiUserEnabled)
            {
                AdatbazisManager man = new AdatbazisManager();
                // Local mode opens the current user's data file and global mode opens a fixed
                // shared file, so inserts run on a separate connection rather than through
                // _lockRepo.
                string database = bLocal ? FelhasznaloEntity.AktualisFelhasznalo.AdatFajl : "Global.dat";

                using (SQLiteConnection conn = man.GetConnection(database))
                {
                    conn.Open();
                    // A single transaction covers the whole batch, so either every lock in it is
                    // stored or none is.
                    SQLiteTransaction lockTran = conn.BeginTransaction();

                    // The command is built once and only its parameter values are rebound for each
                    // entity in insertLock.
                    SQLiteCommand myCommand = createInsertCommand(conn, lockTran);

                    foreach (var lockEntity in lockok)
                    {
                        bool locked = AddLock(lockEntity, conn, lockTran, myCommand);
                        if (!locked)
                        {
                            // Rolling back removes the locks already inserted earlier in this
                            // batch; returning from inside the using block still disposes the
                            // connection.
                            lockTran.Rollback();
                            return locked;
                        }

                    }

                    lockTran.Commit();
                    conn.Close();
                }
            }


            return true;

        }

        public bool RemoveLock(LockEntity LockEntity)
        {
            if (LockManager.IsMultiUserEnabled)
            {
                var lockEntity = _lockRepo.SingleOrDefault(L => L.Id == LockEntity.Id);
                if (lockEntity != null)
                {
                    _lockRepo.Delete(lockEntity);
                    return true;
                }
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Deletes by Param prefix: a request with Param "A" deletes stored locks with Param "A"
        /// and "AB" for the same name and session. Returns false when nothing matched.
        /// </summary>
        public bool RemoveLockByTipus(LockEntity LockEntity) // SessionId + Nev + Tetszoleges Param kezdő rész szerint 
        {
            if (LockManager.IsMultiUserEnabled)
            {
                var removed = false;
                // The matches are copied into an array before any row is deleted, so the query is
                // not enumerated while deletions run.
                var lockEntities = _lockRepo.Find(L => L.Nev == LockEntity.Nev && L.SessionId == LockEntity.SessionId && L.Param.StartsWith(LockEntity.Param)).ToArray();
                foreach (var lockEntity in lockEntities)
                {
                    _lockRepo.Delete(lockEntity);
                    removed = true;
                }

                return removed;
            }
            else
            {
                return true;
            }

        }

        public void ReleaseAllLocksForSession(long sessionId)
        {
            if (LockManager.IsMultiUserEnabled)
            {
                var lockEntities = _lockRepo.Find(l => l.SessionId == sessionId);
                // ToList copies the matches before deleting, for the same reason as in
                // RemoveLockByTipus.
                foreach (var lockEntity in lockEntities.ToList())
                {
                    _lockRepo.Delete(lockEntity);
                }
            }
        }

        /// <summary>
        /// Finds locks of any RW kind with the same Nev and Param; this check is used for exclusive
        /// requests, which conflict with every existing lock. Rows whose Date is more than two days
        /// old are not counted, so stale locks stop blocking.
        /// </summary>
        private DataTable queryLockBarmilyenTipusu(SQLiteConnection connection, SQLiteTransaction tran, LockEntity lockE)
        {
            if (LockManager.IsMultiUserEnabled)
            {
                AdatbazisManager man = new AdatbazisManager();
                DataTable dtLock = man.ExecuteStringQuery("select * from LOCK where Nev = ? and Param = ? and Date > ?", connection, tran,
                    new SQLiteParameter(DbType.String) { Value = lockE.Nev },
                    new SQLiteParameter(DbType.String) { Value = lockE.Param },
                    new SQLiteParameter(DbType.DateTime) { Value = DateTime.Now.AddDays(-2) });
                return dtLock;
            }
            else
            {
                return new DataTable();
            }
        }

        /// <summary>
        /// Finds only exclusive locks with the same Nev and Param, again within the last two days.
        /// This check is used for non-exclusive requests, which can exist alongside each other.
        /// </summary>
        private DataTable queryLockExclusive(SQLiteConnection connection, SQLiteTransaction tran, LockEntity lockE)
        {
            if (LockManager.IsMultiUserEnabled)
            {
                AdatbazisManager man = new AdatbazisManager();
                DataTable dtLock = man.ExecuteStringQuery("select * from LOCK where Nev = ? and Param = ? and RW = ? and Date > ?", connection, tran,
                    new SQLiteParameter(DbType.String) { Value = lockE.Nev },
                    new SQLiteParameter(DbType.String) { Value = lockE.Param },
                    new SQLiteParameter(DbType.String) { Value = LockEntity.LockTipusExclusive },
                    new SQLiteParameter(DbType.DateTime) { Value = DateTime.Now.AddDays(-2) });
                return dtLock;
            }
            else
            {
                return new DataTable();
            }
        }

        /// <summary>
        /// The positional ? placeholders are filled in the order of the Parameters collection. The
        /// parameter names only let insertLock address them, so the Add order must follow the
        /// column list.
        /// </summary>
        private SQLiteCommand createInsertCommand(SQLiteConnection connection, SQLiteTransaction tran)
        {
            SQLiteCommand myCommand = new SQLiteCommand("INSERT INTO Lock (Nev,Param,RW,TranId,SessionId,Date) VALUES (?,?,?,?,?,?)", connection, tran);

            myCommand.Parameters.Add(new SQLiteParameter("@Nev", DbType.String));
            myCommand.Parameters.Add(new SQLiteParameter("@Param", DbType.String));
            myCommand.Parameters.Add(new SQLiteParameter("@RW", DbType.String));
            myCommand.Parameters.Add(new SQLiteParameter("@TranId", DbType.String));
            myCommand.Parameters.Add(new SQLiteParameter("@SessionId", DbType.Int64));
            myCommand.Parameters.Add(new SQLiteParameter("@Date", DbType.DateTime));

            return myCommand;
        }

        /// <summary>
        /// Writes the generated row id back into the entity, so RemoveLock can later find the lock
        /// by Id. The method returns true whenever it returns at all; failures reach the caller as
        /// exceptions.
        /// </summary>
        private bool insertLock(LockEntity lockE, SQLiteCommand myCommand)
        {
            myCommand.Parameters["@Nev"].Value = lockE.Nev;
            myCommand.Parameters["@Param"].Value = lockE.Param;
            myCommand.Parameters["@RW"].Value = lockE.RW;
            myCommand.Parameters["@TranId"].Value = lockE.TranId;
            myCommand.Parameters["@SessionId"].Value = lockE.SessionId;
            myCommand.Parameters["@Date"].Value = lockE.Date;
            myCommand.ExecuteNonQuery();
            AdatbazisManager man = new AdatbazisManager();
            lockE.Id = man.GetLastInsertedIdentity(myCommand.Connection, myCommand.Transaction);

            return true;
        }

        /// <summary>
        /// Invalid input throws instead of returning false, so in the batch method the exception
        /// propagates without reaching Commit.
        /// </summary>
        private bool AddLock(LockEntity lockE, SQLiteConnection connection, SQLiteTransaction tran, SQLiteCommand myCommand)
        {
            if (LockManager.IsMultiUserEnabled)
            {
                if (string.IsNullOrEmpty(lockE.Nev))
                {
                    throw new ApplicationException("Addlock: név megadása kötelező!");
                }
                if (lockE.SessionId == 0)
                {
                    throw new ApplicationException("Addlock: sessionid megadása kötelező!");
                }
                // A null Param becomes an empty string, because the conflict queries compare Param
                // with = and a SQL null never equals anything.
                if (lockE.Param == null)
                {
                    lockE.Param = "";
                }

                DataTable dtLock;
                // Example: an exclusive request on Nev "X" fails if any recent lock on "X" with
                // the same Param exists. A non-exclusive request fails only if an exclusive one
                // exists.
                if (lockE.RW == LockEntity.LockTipusExclusive)
                {
                    dtLock = queryLockBarmilyenTipusu(connection, tran, lockE);
                }
                else
                {
                    dtLock = queryLockExclusive(connection, tran, lockE);
                }

                if (dtLock.Rows.Count > 0)
                {
                    return false;
                }

                // The timestamp is set at insert time, and the two-day window in the conflict
                // queries is measured from it.
                lockE.Date = DateTime.Now;

                insertLock(lockE, myCommand);

            }

            return true;
        }
    }
}
