/*
 * Keeps számlaszám records in the local database through one generic repository: it lists them
 * all, finds one by exact number, inserts one, or clears them all.
 */
using System.Collections.Generic;
using Cimiratkitolto.Model;



namespace Cimiratkitolto.DataRepository
{
    internal class SzamlaszamRepository : ISzamlaszamRepository
    {
        private readonly LocalRepositoryBase<SzamlaszamEntity> _repo;
        private ILocalDbContextHandle _ctx;


        public SzamlaszamRepository(ILocalDbContextHandle ctx)
        {
            _ctx = ctx;
            _repo = new LocalRepositoryBase<SzamlaszamEntity>(ctx);
        }

        public IList<SzamlaszamEntity> ListSzamlaszamok()
        {
            return _repo.GetAll();
        }

        /// <summary>
        /// Returns null when no record has exactly that number.
        /// </summary>
        public SzamlaszamEntity GetSzamlszam(string pSzamlaszam)
        {
            return _repo.FirstOrDefault(sz=>sz.Szamlaszam == pSzamlaszam);
        }

        public void Add(SzamlaszamEntity entity)
        {
            _repo.Insert(entity);
        }

        /// <summary>
        /// Deletes the records one by one from the list loaded before the loop.
        /// </summary>
        public void ClearSzamlaszamok()
        {
            foreach (var entity in _repo.GetAll())
            {
                _repo.Delete(entity);
            }
        }
    }
}
