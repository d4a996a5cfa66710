/*
 * A unit of work over the local database, built like UnitOfWorkGlobalDb: an owning unit opens a
 * local database file through ConcurrentRepoTry and shares one context handle among lazily created
 * repositories. A unit with an outer one forwards every repository getter to it and skips Commit
 * and Dispose. Unlike the global unit, the getters here take no lock.
 */
using System;
using Cimiratkitolto.DataRepository.Nemzetkozi;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Lokális adatbázis megnyitása
    /// </summary>
    public class UnitOfWorkLocalDb : IUnitOfWork, IDisposable
    {
        #region Private változók

        /// <summary>
        /// Non-null means nested: _ctx stays null, and every getter, Commit and Dispose defer to
        /// this unit.
        /// </summary>
        private readonly UnitOfWorkLocalDb _outer;

        private IBeallitasokRepository _beallitasRepo;

        /// <summary>
        /// Shared by all repositories of this unit; null in a nested unit and after Dispose.
        /// </summary>
        public ILocalDbContextHandle _ctx;

        private IFelvevohelyRepository _felvevohelyek;

        private IIrasvedettAdatRepository _irasvedettAdat;

        private IFeladojegyzekRepository _jegyzekRepo;

        private INemzetkoziFeladojegyzekRepository _NemzetkozijegyzekRepo;

        private IKuldemenyRepository _kuldemenyRepo;

        private INemzetkoziKuldemenyRepository _nemzetkoziKuldemenyRepo;

        private ILockRepository _lockRepo;

        private IPartnerAdatokRepository _partnerRepo;

        private INemzetkoziPartnerAdatokRepository _nemzetkoziPartnerRepo;

        private IRagszamRepository _ragszamRepo;

        private ISzamlaszamRepository _szamlaszamRepo;

        private ITorzsAdatRepository _torzsadatRepo;

        #endregion

        #region Ctor

        /// <summary>
        /// Konstruktor
        /// </summary>
        public UnitOfWorkLocalDb(string pFileName = null)
        {
            // pFileName is handed to the configured local factory as is, null included; a null
            // result means the open failed and becomes an ApplicationException.
            _ctx = ConcurrentRepoTry.openLocalDb(pFileName);
            if (_ctx == null)
                throw new ApplicationException("A lokális adatbázis megnyitása nem sikerült!");
        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        public UnitOfWorkLocalDb(UnitOfWorkLocalDb outer)
        {
            // A null outer opens the database with a null file name, the same as the parameterless
            // call.
            if (outer == null)
            {
                _ctx = ConcurrentRepoTry.openLocalDb(null);
                return;
            }
            _outer = outer;
        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        public UnitOfWorkLocalDb(IUnitOfWork iuow)
        {
            UnitOfWorkLocalDb uow = null;
            if (iuow != null)
            {
                // Rejects any IUnitOfWork that is not a UnitOfWorkLocalDb, e.g. a
                // UnitOfWorkGlobalDb, so local and global units cannot be nested in each other.
                if (!(iuow is UnitOfWorkLocalDb))
                    throw new ApplicationException("UnitOfWorkLocalDb: argumentum nem lokáldb!");
                uow = (UnitOfWorkLocalDb)iuow;
            }
            if (uow == null)
            {
                _ctx = ConcurrentRepoTry.openLocalDb(null);
                return;
            }
            _outer = uow;
        }
        #endregion

        #region Public tulajdonságok

        public IIrasvedettAdatRepository IrasvedettAdatRepo
        {
            get
            {
                // An owning unit creates the repository on first access and keeps the instance; a
                // nested unit returns the outer's, so both share one repository.
                return _outer == null ?
                    _irasvedettAdat ??
                    (_irasvedettAdat = new IrasvedettAdatRepository(_ctx)) :
                    _outer.IrasvedettAdatRepo;
            }
        }

        public ILockRepository LockRepo
        {
            get
            {
                return _outer == null ?
                    _lockRepo ??
                    (_lockRepo = new LockRepository(_ctx)) :
                    _outer.LockRepo;
            }
        }

        public IPartnerAdatokRepository PartnerRepo
        {
            get
            {
                // Each getter follows the same owner-or-forward pattern, and every repository
                // receives the same _ctx, so all of them work in one context and one Commit saves
                // them all.
                return _outer == null ?
                    _partnerRepo ??
                    (_partnerRepo = new PartnerAdatokRepository(_ctx)) :
                    _outer.PartnerRepo;
            }
        }

        public INemzetkoziPartnerAdatokRepository NemzetkoziPartnerRepo
        {
            get
            {
                return _outer == null ?
                    _nemzetkoziPartnerRepo ??
                    (_nemzetkoziPartnerRepo = new NemzetkoziPartnerAdatokRepository(_ctx)) :
                    _outer.NemzetkoziPartnerRepo;
            }
        }

        public ISzamlaszamRepository SzamlaszamRepo
        {
            get
            {
                return _outer == null ?
                    _szamlaszamRepo ??
                    (_szamlaszamRepo = new SzamlaszamRepository(_ctx)) :
                    _outer.SzamlaszamRepo;
            }
        }

        public IFeladojegyzekRepository JegyzekRepo
        {
            get
            {
                return _outer == null ?
                    _jegyzekRepo ??
                    (_jegyzekRepo = new FeladojegyzekRepository(_ctx)) :
                    _outer.JegyzekRepo;
            }
        }

        public INemzetkoziFeladojegyzekRepository NemzetkoziJegyzekRepo
        {
            get
            {
                return _outer == null ?
                    _NemzetkozijegyzekRepo ??
                    (_NemzetkozijegyzekRepo = new NemzetkoziFeladojegyzekRepository(_ctx)) :
                    _outer.NemzetkoziJegyzekRepo;
            }
        }

        public IKuldemenyRepository KuldemenyRepo
        {
            get
            {
                return _outer == null ?
                    _kuldemenyRepo ??
                    (_kuldemenyRepo = new KuldemenyRepository(_ctx)) :
                    _outer.KuldemenyRepo;
            }
        }

        public INemzetkoziKuldemenyRepository NemzetkoziKuldemenyRepo
        {
            get
            {
                return _outer == null ?
                    _nemzetkoziKuldemenyRepo ??
                    (_nemzetkoziKuldemenyRepo = new NemzetkoziKuldemenyRepository(_ctx)) :
                    _outer.NemzetkoziKuldemenyRepo;
            }
        }

        public ITorzsAdatRepository TorzsadatRepo
        {
            get
            {
                return _outer == null ?
                    _torzsadatRepo ??
                    (_torzsadatRepo = new TorzsAdatRepository(_ctx)) :
                    _outer.TorzsadatRepo;
            }
        }

        public IBeallitasokRepository Beallitasok
        {
            get
            {
                return _outer == null ?
                    _beallitasRepo ??
                    (_beallitasRepo = new BeallitasokRepository(_ctx)) :
                    _outer.Beallitasok;
            }
        }

        public IRagszamRepository Ragszamok
        {
            get
            {
                return _outer == null ?
                    _ragszamRepo ??
                    (_ragszamRepo = new RagszamRepository(_ctx)) :
                    _outer.Ragszamok;
            }
        }

        /// <summary>
        /// Adding a repository means adding a field and a getter of this shape; Commit needs no
        /// change because it saves the shared context.
        /// </summary>
        public IFelvevohelyRepository Felvevohelyek
        {
            get
            {
                return _outer == null ?
                _felvevohelyek ??
                (_felvevohelyek = new FelvevohelyRepository(_ctx)) :
                _outer.Felvevohelyek;
            }
        }

        #endregion

        #region Public methodok

        public void Commit()
        {
            // Nested units return without saving; their changes are saved when the outermost unit
            // commits.
            if (_outer != null)
            {
                return;
            }
            // One SaveChanges on the shared context, retried by ConcurrentRepoTry when SQLite
            // reports code 5.
            ConcurrentRepoTry.SaveChanges(_ctx.get());
        }

        public void Dispose()
        {
            // A nested unit never disposes the borrowed handle, so the outer unit stays usable
            // after the nested one is disposed.
            if (_outer != null)
                return;
            if (_ctx != null && _outer == null)
            {
                // Nulling the handle makes repeated Dispose calls harmless no-ops; Commit after
                // Dispose fails on the null handle.
                _ctx.Dispose();
                _ctx = null;
            }
        }

        #endregion
    }
}
