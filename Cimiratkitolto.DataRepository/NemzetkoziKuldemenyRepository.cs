/*
 * Reads international shipment records from the local database through a generic repository. The
 * date query filters on the Feladas date of each shipment's Feladojegyzek and passes three
 * navigation selectors along with the filter. The lookup by id returns the first match, or the
 * default when no record matches.
 */
#region

using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Linq;
using Cimiratkitolto.Model;
using log4net;

#endregion

namespace Cimiratkitolto.DataRepository
{
    internal class NemzetkoziKuldemenyRepository : INemzetkoziKuldemenyRepository
    {
        private readonly LocalRepositoryBase<NemzetkoziKuldemenyEntity> _kuldedmenyRepo;
        private ILocalDbContextHandle _ctx;

        public NemzetkoziKuldemenyRepository(ILocalDbContextHandle ctx)
        {
            _ctx = ctx;

            _kuldedmenyRepo = new LocalRepositoryBase<NemzetkoziKuldemenyEntity>(ctx);
        }

        public IList<NemzetkoziKuldemenyEntity> GetKuldemenyekJegyzekekkel(DateTime kezdoDatum, DateTime zaroDatum)
        {
            // The range is half-open: with kezdoDatum 1 January and zaroDatum 1 February, it
            // covers all of January and excludes shipments dated 1 February.
            return _kuldedmenyRepo.Find(k => k.Feladojegyzek.Feladas >= kezdoDatum && k.Feladojegyzek.Feladas < zaroDatum,
                                        k => k.Feladojegyzek, k => k.Vamadatok, k => k.Dokumentumok);
        }

        public NemzetkoziKuldemenyEntity GetKuldemenyById(long pId)
        {
            return _kuldedmenyRepo.FirstOrDefault(k => k.Id == pId);
        }
    }
}
