/*
 * Looks up, lists and deletes NemzetkoziFeladojegyzek lists through one process-wide instance that
 * holds a single UnitOfWorkLocalDb and the repository taken from it. Each wrapper it returns is
 * built with the unit of work current at that moment. Eldob and ReloadUow swap that unit of work
 * for a new one, so wrappers built before the swap keep the old one.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.Logic
{
    public class NemzetkoziFeladojegyzekManager
    {
        /// <summary>
        /// Built once when the type initializes; with the private constructor this is the only
        /// instance, so every caller shares _uow and _jegyzekRepo.
        /// </summary>
        private static readonly NemzetkoziFeladojegyzekManager _instance = new NemzetkoziFeladojegyzekManager();
       
        private INemzetkoziFeladojegyzekRepository _jegyzekRepo;
        private UnitOfWorkLocalDb _uow;

        private NemzetkoziFeladojegyzekManager()
        {
            _uow = new UnitOfWorkLocalDb();
            _jegyzekRepo = _uow.NemzetkoziJegyzekRepo;
        }

        public static NemzetkoziFeladojegyzekManager Instance
        {
            get { return _instance; }
        }

        /// <summary>
        /// Returns null when the repository finds no open list for the given flag; otherwise loads
        /// the Kuldemenyek into the entity before wrapping it, so the wrapper starts with its
        /// shipments present.
        /// </summary>
        public NemzetkoziFeladojegyzek GetNyitottFeladojegyzek(bool pIsLehivasos)
        {
            var feladojegyzek = _jegyzekRepo.GetNyitottFeladojegyzek(pIsLehivasos);
            if (feladojegyzek != null)
            {
                _jegyzekRepo.LoadKuldemenyek(feladojegyzek);
                var jegyzek = new NemzetkoziFeladojegyzek(feladojegyzek, this._uow);
                return jegyzek;
            }
            else
                return null;
        }
        public bool VanNyitottFeladojegyzek()
        {
            return _jegyzekRepo.VanNyitottFeladojegyzek();
        }
        public IList<NemzetkoziFeladojegyzek> GetLezartJegyzekek()
        {
            // ToList runs the query at once, and each closed list is wrapped with the same shared
            // unit of work.
            return _jegyzekRepo.GetJegyzekek(FeladojegyzekAllapot.Lezart).Select(f => new NemzetkoziFeladojegyzek(f, this._uow)).ToList();
        }

        /// <summary>
        /// Deletes bottom-up: each shipment's Dokumentumok and Vamadatok first, then the shipments,
        /// committed together. A fresh unit of work is then created, and the list entity is deleted
        /// and committed through it.
        /// </summary>
        public void Eldob(NemzetkoziFeladojegyzek feladojegyzek)
        {
            // entrity graphic es orokles.. torolni
            foreach (var k in feladojegyzek.Entity.Kuldemenyek)
            {
                _uow.NemzetkoziJegyzekRepo.DeleteDokumentumokFromKuldmeny(k, k.Dokumentumok);
                _uow.NemzetkoziJegyzekRepo.DeleteVamadatokFromKuldmeny(k, k.Vamadatok);
            }
            _uow.NemzetkoziJegyzekRepo.DeleteKuldmenyekFromJegyzek(feladojegyzek.Entity, feladojegyzek.Entity.Kuldemenyek);
            _uow.Commit();
            ReloadUow();
            _uow.NemzetkoziJegyzekRepo.DeleteJegyzek(feladojegyzek.Entity);

            _uow.Commit();
        }

        public void ReloadUow()
        {
            _uow = new UnitOfWorkLocalDb();
            _jegyzekRepo = _uow.NemzetkoziJegyzekRepo;
        }
    }
}
