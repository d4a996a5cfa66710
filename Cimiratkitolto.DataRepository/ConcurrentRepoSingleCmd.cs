/*
 * Runs Single over a query and predicate as a command that ConcurrentRepoTry.Single can retry.
 */
using System;
using System.Data.Entity;
using System.Linq;
using System.Linq.Expressions;

namespace Cimiratkitolto.DataRepository
{
    class ConcurrentRepoSingleCmd<E> : ConcurrentRepoCommandBase 
        where E : class
    {
        private readonly IQueryable<E> _query;

        private readonly Expression<Func<E, bool>> _where;

        public ConcurrentRepoSingleCmd(IQueryable<E> query, Expression<Func<E, bool>> where)
        {
            _query = query;
            _where = where;
        }

        public override object Execute()
        {
            // Single throws InvalidOperationException when zero or several rows match; TryToExec
            // logs and rethrows it without retrying.
            return _query.Single(_where);
        }
    }
}
