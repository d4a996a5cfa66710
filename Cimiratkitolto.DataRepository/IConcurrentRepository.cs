/*
 * Generic repository contract for one entity type: predicate queries with optional eager-load
 * include expressions, plus insert, update and delete.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Cimiratkitolto.DataRepository
{
    public interface IConcurrentRepository<T> where T : class
    {
        IList<T> GetAll(params Expression<Func<T, object>>[] includeProperties);
        IList<T> Find(Expression<Func<T, bool>> where, params Expression<Func<T, object>>[] includeProperties);
        T SingleOrDefault(Expression<Func<T, bool>> where, params Expression<Func<T, object>>[] includeProperties);
        T FirstOrDefault(Expression<Func<T, bool>> where, params Expression<Func<T, object>>[] includeProperties);
        /// <summary>
        /// Delete receives key values as a params object array next to the entity itself.
        /// </summary>
        void Delete(T entity, params object[] keyValues);
        void Insert(T entity);
        void Update(T entity);
    }

    #region "helper composite classes"

    /// <summary>
    /// Command abstraction whose Execute returns an untyped object; it is internal to this
    /// assembly.
    /// </summary>
    interface IConcurrentRepoCommand
    {
        Object Execute();
    }

    #endregion
}
