/*
 * Storage for FeladojegyzekEntity lists: finding the open list, listing lists by state, loading
 * their items and agreements, deleting items, shipments or whole lists, and reading price tables
 * valid on a date. Its two agreement methods have the same signatures as those in
 * IMegallapodasokRepository.
 */
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;


namespace Cimiratkitolto.DataRepository
{
    public interface IFeladojegyzekRepository
    {
        FeladojegyzekEntity GetNyitottFeladojegyzek(bool pIsLehivasos);
        bool VanNyitottFeladojegyzek();
        IList<FeladojegyzekEntity> GetJegyzekek(FeladojegyzekAllapot allapot);
        FeladojegyzekEntity Get(long pId);
        void LoadKuldemenyek(FeladojegyzekEntity jegyzek);
        void DeleteSzallitmanyokFromJegyzek(FeladojegyzekEntity jegyzek, IEnumerable<SzallitmanyEntity> torlendo);
        void DeleteKuldmenyekFromJegyzek(FeladojegyzekEntity jegyzek, IEnumerable<KuldemenyEntity> torlendo);
        IList<MegallapodasEntity> ListAktivMegallapodasok(DateTime pDate);
        MegallapodasEntity LoadFelvevohelyek(MegallapodasEntity entity);
        void AddJegyzek(FeladojegyzekEntity jegyzek);
        void AddMegallapodas(MegallapodasEntity megallapodas);
        void LoadMegallapodas(FeladojegyzekEntity jegyzek);
        MegallapodasEntity GetMegallapodas(long id);
        MegallapodasEntity GetNetCsomagTechnikaiMegallapodas();
        /// <summary>
        /// Generic over the row type; pMegallAzon defaults to null, so callers may pass only the
        /// type and date.
        /// </summary>
        List<T> GetErvenyesDijTorzs<T>(TorzsadatVerzioTipus dijTipus, DateTime pDate, string pMegallAzon = null);
        void DeleteJegyzek(FeladojegyzekEntity pEntity);
    }

}
