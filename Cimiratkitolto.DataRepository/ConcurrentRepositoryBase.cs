/*
 * Wraps single Entity Framework operations as command objects: each constructor only stores the
 * set, query, filter or navigation entry, and nothing touches the data until Execute runs, which
 * returns the result boxed as object. Find looks up by key, the First variants filter a query, and
 * the collection command loads a related collection and returns null.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using System.Data.Entity.Validation;
using System.Data.Entity.Infrastructure;
using Cimiratkitolto.DataRepository.Common;
using System.Data.Entity;
using InvalidOperationException = System.InvalidOperationException;

namespace Cimiratkitolto.DataRepository
{
    #region Abstract classes for Repository commands

    /// <summary>
    /// Command pattern objektum a repository-n
    /// végrehajtandó műveletek absztrakciójához.
    /// Doménspecifikus alosztályokkal.
    /// </summary>
    internal abstract class ConcurrentRepoCommandBase : IConcurrentRepoCommand
    {
        public abstract object Execute();
    }

    /// <summary>
    /// A repository-n végrehajtandó FIND
    /// műveletek absztrakciójához.
    /// </summary>
    internal class ConcurrentRepoFindCmd<E> : ConcurrentRepoCommandBase where E : class
    {
        /// <summary>
        /// Key values in the order of the entity's key properties, as DbSet.Find expects.
        /// </summary>
        private object[] _keyValues;
        private DbSet<E> _table;

        public ConcurrentRepoFindCmd(System.Data.Entity.DbSet<E> table, object[] keyValues)
        {
            _table = table;
            _keyValues = keyValues;
        }

        public override object Execute()
        {
            // DbSet.Find returns an entity already tracked by the context without a query when
            // present, otherwise queries the database; it gives null when no entity has the key.
            return _table.Find(_keyValues);
        }
    }

    /// <summary>
    /// A repository-n végrehajtandó FIRST
    /// bazírozású lekérő műveletek absztrakciójához.
    /// </summary>
    internal class ConcurrentRepoFirstCmd<E> : ConcurrentRepoCommandBase where E : class
    {
        private IQueryable<E> _query;
        private Expression<Func<E, bool>> _where;

        public ConcurrentRepoFirstCmd(IQueryable<E> query, Expression<Func<E, bool>> where)
        {
            _query = query;
            _where = where;
        }

        public override object Execute()
        {
            // Throws InvalidOperationException when no element matches, unlike the FirstOrDefault
            // command, which yields null.
            return _query.First(_where);
        }
    }

    /// <summary>
    /// A repository-n végrehajtandó FIRST_DEF
    /// bazírozású lekérő műveletek absztrakciójához.
    /// </summary>
    internal class ConcurrentRepoFirstOrDefaultCmd<E> : ConcurrentRepoCommandBase where E : class
    {
        private IQueryable<E> _query;
        private Expression<Func<E, bool>> _where;

        public ConcurrentRepoFirstOrDefaultCmd(IQueryable<E> query, Expression<Func<E, bool>> where)
        {
            _query = query;
            _where = where;
        }

        public override object Execute()
        {
            return _query.FirstOrDefault(_where);
        }
    }

    internal class ConcurrentRepoLoadCollCmd<E, R> : ConcurrentRepoCommandBase where E : class
    {
        private DbCollectionEntry<E, R> _entry;

        public ConcurrentRepoLoadCollCmd(DbCollectionEntry<E, R> entry)
        {
            _entry = entry;
        }

        public override object Execute()
        {
            // Load fills the navigation collection from the database; there is no value to return,
            // so Execute gives null.
            _entry.Load();

            return null;
        }
    }
    #endregion
}
