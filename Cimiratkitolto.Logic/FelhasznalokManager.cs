/*
 * Lists and fetches FelhasznaloEntity records through the Felhasznalok repository of a
 * UnitOfWorkGlobalDb that each manager instance creates for itself. Save commits that same unit of
 * work.
 */
#region

using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;

#endregion

namespace Cimiratkitolto.Logic
{
    public class FelhasznalokManager
    {
        private readonly IFelhasznaloRepository _felhasznaloRepo;
        private readonly UnitOfWorkGlobalDb _uow;

        public FelhasznalokManager()
        {
            _uow = new UnitOfWorkGlobalDb();

            _felhasznaloRepo = _uow.Felhasznalok;
        }

        public List<FelhasznaloEntity> ListFelhasznalok() => _felhasznaloRepo.ListFelhasznalok().ToList();

        public FelhasznaloEntity GetFelhasznalo(long id) => _uow.Felhasznalok.GetFelhasznalo(id);

        public void Save()
        {
            _uow.Commit();
        }

    }
}
