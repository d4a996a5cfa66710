/*
 * Reads KuldemenyEntity items in a date range together with their lists, or one by id.
 */
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;


namespace Cimiratkitolto.DataRepository
{
    public interface IKuldemenyRepository
    {
        IList<KuldemenyEntity> GetKuldemenyekJegyzekekkel(DateTime kezdoDatum, DateTime zaroDatum);
        KuldemenyEntity GetKuldemenyById(long pId);
    }
}
