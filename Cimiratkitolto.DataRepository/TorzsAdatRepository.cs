/*
 * Reads the scls* tables and their TorzsadatVerziok entries from the local database, all through
 * one shared context. Version-aware lookups first find the version of a type whose validity covers
 * a moment, optionally narrowed by MegallAzon, and then filter rows by that version's id. Rows
 * stored under version id 0 are read by separate methods. ReplaceTable swaps the whole content of
 * one allowed table for a new list.
 */
using System;
using System.Collections.Generic;
using System.Data.Entity;
using System.Linq;
using Cimiratkitolto.Model;
using ClsStr1;


namespace Cimiratkitolto.DataRepository
{
    internal class TorzsAdatRepository : ITorzsAdatRepository
    {
        private readonly LocalRepositoryBase<sclsAlapszolgDij> _AlapszolgDijRepo;
        private readonly LocalRepositoryBase<sclsKulonszolgDij> _KulonszolgDijRepo;
        private readonly LocalRepositoryBase<sclsLepcsosDij> _LepcsosDijRepo;
        private readonly LocalRepositoryBase<sclsSzolgFelt> _SzolgFeltRepo;
        private readonly LocalRepositoryBase<sclsSzolgParam> _SzolgParamRepo;
        private readonly LocalRepositoryBase<sclsSzorzosDij> _SzorzosDijRepo;
        private readonly ILocalDbContextHandle _ctx;
        private readonly LocalRepositoryBase<TorzsadatVerziokEntity> _torzsadatRepo;


        public TorzsAdatRepository(ILocalDbContextHandle ctx)
        {
            _ctx = ctx;

            _AlapszolgDijRepo = new LocalRepositoryBase<sclsAlapszolgDij>(ctx);
            _KulonszolgDijRepo = new LocalRepositoryBase<sclsKulonszolgDij>(ctx);
            _LepcsosDijRepo = new LocalRepositoryBase<sclsLepcsosDij>(ctx);
            _SzolgFeltRepo = new LocalRepositoryBase<sclsSzolgFelt>(ctx);
            _SzolgParamRepo = new LocalRepositoryBase<sclsSzolgParam>(ctx);
            _torzsadatRepo = new LocalRepositoryBase<TorzsadatVerziokEntity>(ctx);
            _SzorzosDijRepo = new LocalRepositoryBase<sclsSzorzosDij>(ctx);
        }


        public IList<sclsAlapszolgDij> ListSclsAlapszolgDij()
        {
            return _AlapszolgDijRepo.GetAll();
        }

        public IList<sclsKulonszolgDij> ListSclsKulonSzolgDij()
        {
            return _KulonszolgDijRepo.GetAll();
        }

        public IList<sclsLepcsosDij> ListSclsLepcsosDij()
        {
            return _LepcsosDijRepo.GetAll();
        }

        public IList<sclsSzolgFelt> ListSclsSzolgFelt()
        {
            return _SzolgFeltRepo.GetAll();
        }

        public IList<sclsSzolgParam> ListSclsSzolgParam()
        {
            return _SzolgParamRepo.GetAll();
        }

        /// <summary>
        /// An empty list returns before anything is deleted, so it leaves the table as it was. The
        /// table name comes from the runtime type of the first element and must be one of the five
        /// listed names, or NotSupportedException is thrown. The DELETE runs at once through
        /// ExecuteSqlCommand, but the new rows are only added to the context and reach the database
        /// when the context is saved.
        /// </summary>
        public void ReplaceTable<T>(IList<T> mentendo) where T : class
        {
            var ctx = _ctx.get();
            if (mentendo.Count == 0)
                return;
            var allowedTypes = new HashSet<string>
            {
                "sclsAlapszolgDij",
                "sclsKulonszolgDij",
                "sclsLepcsosDij",
                "sclsSzolgFelt",
                "sclsSzolgParam"
            };
            var type = mentendo.First().GetType();
            if (!allowedTypes.Contains(type.Name))
            {
                throw new NotSupportedException("Ilyen típusú tábla mentése nem lehetséges!");
            }
            ctx.Database.ExecuteSqlCommand("delete " + mentendo.First().GetType().Name);
            foreach (var entity in mentendo)
            {
                ctx.Set<T>().Add(entity);
            }
        }

        public IList<TorzsadatVerziokEntity> ListTorzsadatVerziok()
        {
            return _torzsadatRepo.GetAll();
        }
        /// <summary>
        /// Without MegallAzon, every version of the type is returned. With it, only versions whose
        /// MegallAzon equals it exactly are returned.
        /// </summary>
        public IList<TorzsadatVerziokEntity> ListTorzsadatVerziok(TorzsadatVerzioTipus pTipus, string pMegallAzon = null)
        {
            if (string.IsNullOrEmpty(pMegallAzon))
            {
                return _torzsadatRepo.Find(x => x.Tipus == (int) (pTipus));
            }
            else
            {
                return _torzsadatRepo.Find(x => x.Tipus == (int) (pTipus) && x.MegallAzon.Equals(pMegallAzon));
            }
        }

        public IList<sclsSzolgParam> ListSzolgParam(DateTime mikor, string paramNev)
        {
            // Parameters belong to the service-parameter version that is valid at the given time.
            var torzsVer =
                GetTorzsadatVerzio(Cimiratkitolto.Model.TorzsadatVerzioTipus.SzolgParam, mikor);

            // Ha nincs megfelelő verzió, akkor visszaadjuk, hogy nincs paraméter.
            if (torzsVer == null)
            {
                return new List<sclsSzolgParam>();
            }
            // The parameter name must match exactly within the found version, and several rows may
            // match.
            return _SzolgParamRepo.Find(p => p.TorzsadatVerzioId == torzsVer.Id && p.sParNev == paramNev);

        }

        /// <summary>
        /// Each of these four methods returns the rows of one table stored under version id 0
        /// rather than under a looked-up version.
        /// </summary>
        public IList<sclsKulonszolgDij> GetTemplateNetCsomagKulonSzolgDijak()
        {
            const long TEMPLATE_ID = 0;
            return _KulonszolgDijRepo.Find(x => x.TorzsadatVerzioId == TEMPLATE_ID);
        }
        public IList<sclsAlapszolgDij> GetTemplateNetCsomagAlapSzolgDijak()
        {
            const long TEMPLATE_ID = 0;
            return _AlapszolgDijRepo.Find(x => x.TorzsadatVerzioId == TEMPLATE_ID);
        }
        public IList<sclsSzorzosDij> GetTemplateNetCsomagSzorosDijak()
        {
            const long TEMPLATE_ID = 0;
            return _SzorzosDijRepo.Find(x => x.TorzsadatVerzioId == TEMPLATE_ID);
        }
        public IList<sclsLepcsosDij> GetTemplateNetCsomagLepcsosDijak()
        {
            const long TEMPLATE_ID = 0;
            return _LepcsosDijRepo.Find(x => x.TorzsadatVerzioId == TEMPLATE_ID);
        }

        #region TorzsadatVerzio

        /// <summary>
        /// Both validity bounds are inclusive. No ordering is applied, so when several versions of
        /// a type cover the moment, the first one the query yields is returned. The method returns
        /// null when no version covers the moment, and ListSzolgParam turns that into an empty
        /// list.
        /// </summary>
        public TorzsadatVerziokEntity GetTorzsadatVerzio(Cimiratkitolto.Model.TorzsadatVerzioTipus pTipus,
                                                         DateTime mikor, string pMegallAzon = null)
        {
            if (string.IsNullOrEmpty(pMegallAzon))
            {
                return
                    _torzsadatRepo.FirstOrDefault(
                        x => x.Tipus == (int)(pTipus) && x.ErvTol <= mikor && x.ErvIg >= mikor);
            }
            return
                _torzsadatRepo.FirstOrDefault(
                    x =>
                    x.Tipus == (int)(pTipus) && x.ErvTol <= mikor && x.ErvIg >= mikor && x.MegallAzon.Equals(pMegallAzon));
        }
        #endregion
    }
}
