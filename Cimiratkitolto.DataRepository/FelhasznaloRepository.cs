/*
 * Lists, looks up, adds and deletes FelhasznaloEntity rows of the global database, with each
 * method forwarding to one GlobalRepositoryBase on the caller's context handle.
 */
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.DataRepository
{
    public class FelhasznaloRepository : IFelhasznaloRepository
    {
        private readonly GlobalRepositoryBase<FelhasznaloEntity> _felhasznaloRepo;

        private IGlobalDbContextHandle _ctx;

        public FelhasznaloRepository(IGlobalDbContextHandle ctx)
        {
            _ctx = ctx;
            _felhasznaloRepo = new GlobalRepositoryBase<FelhasznaloEntity>(ctx);
        }

        public IList<FelhasznaloEntity> ListFelhasznalok()
        {
            return _felhasznaloRepo.GetAll();
        }

        public FelhasznaloEntity GetFelhasznalo(long id)
        {
            // Matches on Id only, through the base repository's FirstOrDefault.
            return _felhasznaloRepo.FirstOrDefault(f => f.Id == id);
        }

        public void AddFelhasznalo(FelhasznaloEntity pFelhasznalo)
        {
            _felhasznaloRepo.Insert(pFelhasznalo);
        }

        public void DeleteFelhasznalo(FelhasznaloEntity pFelhasznalo)
        {
            // The base Delete takes the key separately, and the entity's own Id is passed as that
            // key, so it must be set before the call.
            _felhasznaloRepo.Delete(pFelhasznalo, pFelhasznalo.Id);
        }
    }
}
