/*
 * Runs SingleOrDefault over a query and predicate as a command that
 * ConcurrentRepoTry.SingleOrDefault can retry.
 */
using System;
using System.Linq;
using System.Linq.Expressions;

namespace Cimiratkitolto.DataRepository
{
    class ConcurrentRepoSingleOrDefaultCmd<E> : ConcurrentRepoCommandBase
        where E : class
    {
        private readonly IQueryable<E> _query;

        private readonly Expression<Func<E, bool>> _where;

        public ConcurrentRepoSingleOrDefaultCmd(IQueryable<E> query, Expression<Func<E, bool>> where)
        {
            _query = query;
            _where = where;
        }

        public override object Execute()
        {
            // No match gives null; several matches throw InvalidOperationException, which
            // TryToExec rethrows without retrying.
            return _query.SingleOrDefault(_where);
        }
    }
}
