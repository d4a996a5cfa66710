/*
 * International counterpart of IFeladojegyzekRepository, with Nemzetkozi entity types: open-list
 * lookup, lists by state, loading items and agreements, deletions and price tables valid on a
 * date. It has no DeleteSzallitmanyokFromJegyzek, but adds two deletions that work one level
 * deeper, on the documents and customs data of a single item.
 */
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface INemzetkoziFeladojegyzekRepository
    {
        NemzetkoziFeladojegyzekEntity GetNyitottFeladojegyzek(bool pIsLehivasos);
        bool VanNyitottFeladojegyzek();
        IList<NemzetkoziFeladojegyzekEntity> GetJegyzekek(FeladojegyzekAllapot allapot);
        NemzetkoziFeladojegyzekEntity Get(long pId);
        void LoadKuldemenyek(NemzetkoziFeladojegyzekEntity jegyzek);
        void DeleteKuldmenyekFromJegyzek(NemzetkoziFeladojegyzekEntity jegyzek, IEnumerable<NemzetkoziKuldemenyEntity> torlendo);
        /// <summary>
        /// These two remove child rows from one NemzetkoziKuldemenyEntity, while the list-level
        /// delete above removes whole items.
        /// </summary>
        void DeleteDokumentumokFromKuldmeny(NemzetkoziKuldemenyEntity kuldemeny, IEnumerable<NemzetkoziKuldemenyDokumentumEntity> torlendo);
        void DeleteVamadatokFromKuldmeny(NemzetkoziKuldemenyEntity kuldemeny, IEnumerable<NemzetkoziKuldemenyVamadatEntity> torlendo);
        IList<NemzetkoziMegallapodasEntity> ListAktivMegallapodasok(DateTime pDate);
        NemzetkoziMegallapodasEntity LoadFelvevohelyek(NemzetkoziMegallapodasEntity entity);
        void AddJegyzek(NemzetkoziFeladojegyzekEntity jegyzek);
        void AddMegallapodas(NemzetkoziMegallapodasEntity megallapodas);
        void LoadMegallapodas(NemzetkoziFeladojegyzekEntity jegyzek);
        NemzetkoziMegallapodasEntity GetMegallapodas(long id);

        NemzetkoziMegallapodasEntity GetNetCsomagTechnikaiMegallapodas();
        /// <summary>
        /// pMegallAzon is optional and defaults to null, the same shape as in the domestic
        /// repository.
        /// </summary>
        List<T> GetErvenyesDijTorzs<T>(TorzsadatVerzioTipus dijTipus, DateTime pDate, string pMegallAzon = null);
        void DeleteJegyzek(NemzetkoziFeladojegyzekEntity pEntity);
    }

}
