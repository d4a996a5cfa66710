/*
 * Declares RagszamTartomany, a record that is fixed after construction, and
 * IrasvedettAdatRepository. The repository reads and inserts IrasvedettAdatEntity rows in either
 * the global or the local database. The constructor that was called decides which one: it fills
 * one base repository field and leaves the other null. GetList reads from whichever repository
 * exists and checks the global one first. GetLast builds on GetList to return the entry with the
 * highest Id.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.DataRepository.Common;
using Cimiratkitolto.Model;
using System.Linq.Expressions;

namespace Cimiratkitolto.DataRepository
{
    public class RagszamTartomany
    {
        /// <summary>
        /// Ragszamok.Kategoria: 1 for domestic consignments, 2 for international ones.
        /// </summary>
        public enum TipusaEnum
        {
            Kuldemeny = 1,
            NemzetkoziKuldemeny = 2
        }

        /// <summary>
        /// Every property has a private setter and is set only here, so an instance never changes
        /// after construction.
        /// </summary>
        public RagszamTartomany(DateTime betoltesDatum, DateTime ervtol, DateTime ervig, long kezdo, long zaro,
            long kategoria)
        {
            this.BetoltesDatum = betoltesDatum;
            this.Ervtol = ervtol;
            this.Ervig = ervig;
            this.Kezdo = kezdo;
            this.Zaro = zaro;
            // The category is stored as a plain long rather than as TipusaEnum, so any number is
            // accepted. To test it, compare against the enum cast to long.
            iRagszamKategoria = kategoria;
        }

        public DateTime BetoltesDatum { get; private set; }
        public DateTime Ervtol { get; private set; }
        public DateTime Ervig { get; private set; }
        public Int64 Kezdo { get; private set; }
        public Int64 Zaro { get; private set; }
        public Int64 iRagszamKategoria { get; private set; }
    }

    public class IrasvedettAdatRepository : IIrasvedettAdatRepository
    {
        private readonly GlobalRepositoryBase<IrasvedettAdatEntity> _repoGlobal;
        private readonly LocalRepositoryBase<IrasvedettAdatEntity> _repoLocal;

        private IGlobalDbContextHandle _globalCtx;

        private ILocalDbContextHandle _localCtx;

        /// <summary>
        /// Builds a local-only instance; _repoGlobal and _globalCtx stay null.
        /// </summary>
        public IrasvedettAdatRepository(ILocalDbContextHandle pCtx)
        {
            this._localCtx = pCtx;
            this._repoLocal = new LocalRepositoryBase<IrasvedettAdatEntity>(_localCtx);
        }

        /// <summary>
        /// Builds a global-only instance; _repoLocal and _localCtx stay null.
        /// </summary>
        public IrasvedettAdatRepository(IGlobalDbContextHandle pCtx)
        {
            this._globalCtx = pCtx;
            this._repoGlobal = new GlobalRepositoryBase<IrasvedettAdatEntity>(_globalCtx);
        }

        /// <summary>
        /// Requires an instance built with the global handle; on a local instance _repoGlobal is
        /// null.
        /// </summary>
        public void AddIrasvedettAdatToGlobal(IrasvedettAdatEntity pEntity)
        {
            _repoGlobal.Insert(pEntity);
        }

        /// <summary>
        /// Requires an instance built with the local handle; on a global instance _repoLocal is
        /// null.
        /// </summary>
        public void AddIrasvedettAdatToLocal(IrasvedettAdatEntity pEntity)
        {
            _repoLocal.Insert(pEntity);
        }

        /// <summary>
        /// The default empty fajlNev means no filter; otherwise only rows whose FajlNev equals it
        /// exactly are considered. For example, Ids 3, 7 and 5 sort to 3, 5, 7, so the entry with
        /// Id 7 is returned. The result is null when there is no repository, no row, or no match.
        /// </summary>
        public IrasvedettAdatEntity GetLast(string fajlNev = "")
        {
            var list = GetList();
            if (list != null)
            {
                if (String.IsNullOrEmpty(fajlNev))
                    return list.OrderBy(i => i.Id).LastOrDefault();
                return list.Where(i => i.FajlNev == fajlNev).OrderBy(i => i.Id).LastOrDefault();
            }

            return null;
        }

        public IList<IrasvedettAdatEntity> GetList()
        {
            // The global repository is checked first, although a single instance only ever has one
            // of the two set.
            if (this._repoGlobal != null)
            {
                return this._repoGlobal.GetAll();
            }

            if (this._repoLocal != null)
            {
                return this._repoLocal.GetAll();
            }

            // Reached only if neither constructor set a repository.
            return null;
        }
    }
}
