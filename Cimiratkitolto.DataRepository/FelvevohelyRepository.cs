/*
 * Inserts a FelvevohelyEntity into the local database only when GetByNameAndIrsz finds no row with
 * the same Nev and Irsz. GetByNameAndIrsz compares Nev case-insensitively through ToUpper on both
 * sides and compares Irsz exactly.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.DataRepository
{
    public class FelvevohelyRepository : IFelvevohelyRepository
    {
        private readonly LocalRepositoryBase<FelvevohelyEntity> _felvevohelyRepo;
        private ILocalDbContextHandle _ctx;

        public FelvevohelyRepository(ILocalDbContextHandle pCtx)
        {
            _ctx = pCtx;
            _felvevohelyRepo = new LocalRepositoryBase<FelvevohelyEntity>(_ctx);
        }

        public void Add(FelvevohelyEntity item)
        {
            // A duplicate is skipped without any signal to the caller, so Add cannot tell the
            // caller whether a row was inserted.
            var result = GetByNameAndIrsz(item.Nev, item.Irsz);
            if (result == null)
            {
                _felvevohelyRepo.Insert(item);
            }
        }

        public FelvevohelyEntity GetByNameAndIrsz(string name, string irsz)
        {
            // For example, name "abc" with irsz "1000" matches a stored Nev of "ABC" with Irsz
            // "1000", but not Irsz "01000".
            var result =
                _felvevohelyRepo.FirstOrDefault(f => f.Nev.ToUpper().Equals(name.ToUpper()) && f.Irsz.Equals(irsz));
            return result;
        }
    }
}
