/*
 * Runs SaveChanges on the given context as a retryable command for ConcurrentRepoTry.SaveChanges;
 * the affected-row count is dropped and null is returned.
 */
using System.Data.Entity;

namespace Cimiratkitolto.DataRepository
{
    class ConcurrentRepoSavechangesCmd : ConcurrentRepoCommandBase
    {
        private readonly DbContext _db;

        public ConcurrentRepoSavechangesCmd(DbContext db)
        {
            _db = db;
        }

        public override object Execute()
        {
            _db.SaveChanges();
            return null;
        }
    }
}
