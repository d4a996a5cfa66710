/*
 * International twin of IKuldemenyRepository: NemzetkoziKuldemenyEntity items in a date range with
 * their lists, or one by id.
 */
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface INemzetkoziKuldemenyRepository
    {
        IList<NemzetkoziKuldemenyEntity> GetKuldemenyekJegyzekekkel(DateTime kezdoDatum, DateTime zaroDatum);
        NemzetkoziKuldemenyEntity GetKuldemenyById(long pId);
    }
}
