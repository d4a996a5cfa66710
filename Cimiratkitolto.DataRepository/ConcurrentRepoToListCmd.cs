/*
 * Materializes a query into a List as a command, so the database round trip runs inside
 * ConcurrentRepoTry's retry loop.
 */
using System.Linq;

namespace Cimiratkitolto.DataRepository
{
    class ConcurrentRepoToListCmd<E> : ConcurrentRepoCommandBase 
        where E : class
    {
        private readonly IQueryable<E> _query;

        public ConcurrentRepoToListCmd(IQueryable<E> query)
        {
            _query = query;
        }

        public override object Execute()
        {
            return _query.ToList();
        }
    }
}
