/*
 * Gives the program one shared access point to Feladojegyzek records in the local database through
 * a single unit of work and its repository. Each returned Feladojegyzek wraps an entity and is
 * bound to the unit of work current when it was created. ReloadUow replaces that unit of work, and
 * objects created before a reload keep the old one.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.Logic
{
    public class FeladojegyzekManager
    {
        /// <summary>
        /// Created once, when the type is first initialized, so every caller shares the same unit
        /// of work.
        /// </summary>
        private static readonly FeladojegyzekManager _instance = new FeladojegyzekManager();

        private IFeladojegyzekRepository _jegyzekRepo;
        private UnitOfWorkLocalDb _uow;

        #region Ctor
        private FeladojegyzekManager()
        {
            _uow = new UnitOfWorkLocalDb();
            _jegyzekRepo = _uow.JegyzekRepo;
        }
        #endregion

        #region Access
        public static FeladojegyzekManager Instance
        {
            get
            {
                return _instance;
            }
        }
        #endregion
        #region Ceges
        public Feladojegyzek GetNyitottFeladojegyzek(bool pIsLehivasos)
        {
            FeladojegyzekEntity eFeladojegyzek = _jegyzekRepo.GetNyitottFeladojegyzek(pIsLehivasos);
            if (eFeladojegyzek != null)
            {
                // Kuldemenyek are loaded explicitly before wrapping; when the repository finds no
                // open record, the method returns null.
                _jegyzekRepo.LoadKuldemenyek(eFeladojegyzek);
                return new Feladojegyzek(eFeladojegyzek, _uow);
            }
            return null;
        }

        public bool VanNyitottFeladojegyzek()
        {
            return _jegyzekRepo.VanNyitottFeladojegyzek();
        }

        public IList<Feladojegyzek> GetLezartJegyzekek()
        {
            return _jegyzekRepo.GetJegyzekek(FeladojegyzekAllapot.Lezart).Select(f => new Feladojegyzek(f, _uow)).ToList();
        }

        public void Eldob(Feladojegyzek feladojegyzek)
        {
            // Child Szallitmanyok and Kuldemenyek are deleted and committed first. The list itself
            // is then deleted through a fresh unit of work in a second commit.
            _uow.JegyzekRepo.DeleteSzallitmanyokFromJegyzek(feladojegyzek.Entity, feladojegyzek.Entity.Szallitmanyok);
            _uow.JegyzekRepo.DeleteKuldmenyekFromJegyzek(feladojegyzek.Entity, feladojegyzek.Entity.Kuldemenyek);
            _uow.Commit();
            ReloadUow();
            _uow.JegyzekRepo.DeleteJegyzek(feladojegyzek.Entity);
            _uow.Commit();
        }

        public void ReloadUow()
        {
            _uow = new UnitOfWorkLocalDb();
            _jegyzekRepo = _uow.JegyzekRepo;
        }
        #endregion

    }
}
