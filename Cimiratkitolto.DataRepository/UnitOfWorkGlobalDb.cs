/*
 * A unit of work over the global database that either owns a context handle or borrows everything
 * from an outer unit. An owning unit opens the database through ConcurrentRepoTry, creates each
 * repository lazily on first access over its one handle, saves them all in Commit and disposes the
 * handle in Dispose. A unit built with an outer one keeps no handle: every repository getter and
 * ReloadCimadatok forward to the outer unit, and Commit and Dispose return at once, so only the
 * outermost unit saves and closes.
 */
using System;
using Cimiratkitolto.DataRepository;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Global database unit of work
    /// </summary>
    public class UnitOfWorkGlobalDb : IUnitOfWork, IDisposable
    {
        #region Private változók

        /// <summary>
        /// When set, this unit is nested and _ctx stays null; all work goes to this outer unit.
        /// </summary>
        private readonly UnitOfWorkGlobalDb _outer;

        /// <summary>
        /// Locks that guard the lazy creation of the matching repository fields in the getters
        /// below.
        /// </summary>
        private readonly object _beallitasokLock = new object();

        private readonly object _cimadatLock = new object();

        private readonly object _emialSzolgaltatokLock = new object();

        private readonly object _felhasznalokLock = new object();

        private readonly object _irasvedettAdatLock = new object();

        private readonly object _lockLock = new object();

        private readonly object _sessionLock = new object();

        private IIrasvedettAdatRepository _iravedettAdatRepo;

        private IAlapAdatRepository _alapadatRepo;

        private object _alapadatLock = new object();

        private IBeallitasokRepository _beallitasRepo;

        private ICimadatokRepository _cimadatRepo;

        /// <summary>
        /// Null in a nested unit and after Dispose.
        /// </summary>
        public IGlobalDbContextHandle _ctx;

        private IEmailSzolgaltatokRepository _emailRepo;

        private IFelhasznaloRepository _felhasznaloRepo;

        private ILockRepository _lockRepo;

        private ISessionRepository _sessionRepo;

        #endregion

        #region Ctor

        public UnitOfWorkGlobalDb()
        {
            // The 'as' cast in ConcurrentRepoTry turns an unexpected open result into null, which
            // is turned into an ApplicationException here.
            _ctx = ConcurrentRepoTry.openGlobalDb();
            if (_ctx == null)
                throw new ApplicationException("A globális adatbázis megnyitása nem sikerült!");
        }

        /// <summary>
        /// A null outer makes this an owning unit that opens its own global database.
        /// </summary>
        public UnitOfWorkGlobalDb(UnitOfWorkGlobalDb outer)
        {
            if (outer == null)
            {
                _ctx = ConcurrentRepoTry.openGlobalDb();
                return;
            }
            _outer = outer;
        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        public UnitOfWorkGlobalDb(IUnitOfWork iuow)
        {
            UnitOfWorkGlobalDb uow = null;
            if (iuow != null)
            {
                // Only another UnitOfWorkGlobalDb can be the outer unit; e.g. passing a
                // UnitOfWorkLocalDb throws ApplicationException here.
                if (!(iuow is UnitOfWorkGlobalDb))
                    throw new ApplicationException("UnitOfWorkGlobalDb: argumentum nem globáldb!");
                uow = (UnitOfWorkGlobalDb)iuow;
            }
            if (uow == null)
            {
                _ctx = ConcurrentRepoTry.openGlobalDb();
                return;
            }
            _outer = uow;
        }

        #endregion

        #region Public tulajdonságok

        public IAlapAdatRepository Alapadatok
        {
            get
            {
                // Same owner-or-forward rule as the other getters, creating AlapAdatRepository on
                // first use.
                return _outer == null ?
                    _alapadatRepo ?? (_alapadatRepo = new AlapAdatRepository(_ctx)) :
                        _outer.Alapadatok;
            }
        }

        public ICimadatokRepository Cimadatok
        {
            get
            {
                // A nested unit returns the outer unit's instance, so nested and outer callers
                // share one repository and one context.
                if (_outer != null)
                    return _outer.Cimadatok;
                lock (_cimadatLock)
                {
                    // The ?? assignment creates the repository once per owning unit; later calls
                    // return the same instance.
                    return _cimadatRepo ?? (_cimadatRepo = new CimadatokRepository(_ctx));
                }
            }
        }


        public IFelhasznaloRepository Felhasznalok
        {
            get
            {
                if (_outer != null)
                    return _outer.Felhasznalok;
                lock (_felhasznalokLock)
                {
                    return _felhasznaloRepo ?? (_felhasznaloRepo = new FelhasznaloRepository(_ctx));
                }
            }
        }


        public IEmailSzolgaltatokRepository EmailSzolgaltatok
        {
            get
            {
                if (_outer != null)
                    return _outer.EmailSzolgaltatok;
                lock (_emialSzolgaltatokLock)
                {
                    return _emailRepo ?? (_emailRepo = new EmailSzolgaltatokRepository(_ctx));
                }
            }
        }

        public IBeallitasokRepository Beallitasok
        {
            get
            {
                if (_outer != null)
                    return _outer.Beallitasok;
                lock (_beallitasokLock)
                {
                    return _beallitasRepo ?? (_beallitasRepo = new BeallitasokRepository(_ctx));
                }
            }
        }

        /// <summary>
        /// Irasvedett adat referencia
        /// </summary>
        public IIrasvedettAdatRepository IrasvedettAdatRepo
        {
            get
            {
                if (_outer != null)
                    return _outer.IrasvedettAdatRepo;
                lock (_irasvedettAdatLock)
                {
                    return _iravedettAdatRepo ?? (_iravedettAdatRepo = new IrasvedettAdatRepository(_ctx));
                }
            }
        }

        public ISessionRepository SessionRepo
        {
            get
            {
                if (_outer != null)
                    return _outer.SessionRepo;
                lock (_sessionLock)
                {
                    return _sessionRepo ?? (_sessionRepo = new SessionRepository(_ctx));
                }
            }
        }

        public ILockRepository LockRepo
        {
            get
            {
                if (_outer != null)
                    return _outer.LockRepo;
                lock (_lockLock)
                {
                    return _lockRepo ?? (_lockRepo = new LockRepository(_ctx));
                }
            }
        }

        #endregion

        #region Public methodok

        public void Commit()
        {
            // Nested units never save; their changes wait for the outer unit's Commit.
            if (_outer != null)
            {
                return;
            }

            // Every repository of this unit and of units nested in it uses this one context, so
            // one retried SaveChanges stores all of their changes.
            ConcurrentRepoTry.SaveChanges(_ctx.get());
        }

        public void Dispose()
        {
            // Only the owning unit disposes the handle; Commit after Dispose fails because _ctx is
            // then null.
            if (_outer != null)
                return;
            if (_ctx != null)
            {
                _ctx.Dispose();
                _ctx = null;
            }
        }

        /// <summary>
        /// hálózati cím újraolvasás a DB-ből
        /// </summary>
        public void ReloadCimadatok()
        {
            if (_outer != null)
            {
                _outer.ReloadCimadatok();
                return;
            }
            // The Cimadatok getter takes this same lock again on the same thread, which Monitor
            // allows, so there is no deadlock; the cast holds because that getter only ever
            // creates a CimadatokRepository.
            lock (_cimadatLock)
            {
                ((CimadatokRepository)Cimadatok).Reload(_ctx);
            }
        }

        #endregion
    }
}
