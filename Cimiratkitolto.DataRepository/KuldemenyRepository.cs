/*
 * Reads KuldemenyEntity rows from the local database, either by a date window on the related
 * Feladojegyzek.Feladas or by Id.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.Model;
using Cimiratkitolto.DataRepository;
using System.Linq.Expressions;

namespace Cimiratkitolto.DataRepository
{
    class KuldemenyRepository : IKuldemenyRepository
    {
        private readonly LocalRepositoryBase<KuldemenyEntity> _kuldedmenyRepo;
        private ILocalDbContextHandle _ctx;

        public KuldemenyRepository(ILocalDbContextHandle ctx)
        {
            _ctx = ctx;
            _kuldedmenyRepo = new LocalRepositoryBase<KuldemenyEntity>(ctx);
        }

        /// <summary>
        /// The window is half-open: start inclusive, end exclusive. For example, kezdoDatum 1 Jan
        /// 00:00 and zaroDatum 2 Jan 00:00 cover exactly one day, without double-counting midnight.
        /// The second expression passes the Feladojegyzek navigation to Find.
        /// </summary>
        public IList<KuldemenyEntity> GetKuldemenyekJegyzekekkel(DateTime kezdoDatum, DateTime zaroDatum)
        {
            return _kuldedmenyRepo.Find(k =>
                                        k.Feladojegyzek.Feladas >= kezdoDatum && k.Feladojegyzek.Feladas < zaroDatum,
                                        k => k.Feladojegyzek);
        }

        /// <summary>
        /// Returns null when no row has this Id.
        /// </summary>
        public KuldemenyEntity GetKuldemenyById(Int64 pId)
        {
            return _kuldedmenyRepo.FirstOrDefault(k => k.Id == pId);
        }
    }
}
