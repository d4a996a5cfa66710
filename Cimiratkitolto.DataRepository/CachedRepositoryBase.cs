/*
 * Keeps a read-only, in-memory copy of the E entities, loaded through a repository made by a
 * factory the caller supplies, and answers GetAll, Find, SingleOrDefault and FirstOrDefault from
 * that copy. The cache lives in static fields, so all instances for the same E share one list. An
 * instance built while no inner repository is set loads the list, later instances reuse it, and
 * reload on any instance replaces it for all of them. Queries run as LINQ over the cached list
 * through AsQueryable, and each write method throws NotImplementedException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;
using System.Linq.Expressions;
using System.Data.Entity;
using System.Data.Entity.Validation;
using Cimiratkitolto.DataRepository.Common;
using log4net;

namespace Cimiratkitolto.DataRepository
{
    public class CachedRepositoryBase<E> : IConcurrentRepository<E>, IDisposable where E : class
    {
        /// <summary>
        /// Static fields are per closed generic type, so each E has its own lock and its own cached
        /// data.
        /// </summary>
        private static object _synchLock = new object();

        /// <summary>
        /// Set together by reload: _collection is the list returned by the inner repository's
        /// GetAll, and _collectionEnum and _collectionQuery are views over that same list, the
        /// latter used for LINQ filtering.
        /// </summary>
        private static IConcurrentRepository<E> _repo;
        private static IEnumerable<E> _collectionEnum;
        private static IQueryable<E> _collectionQuery;
        private static IList<E> _collection;

        /// <summary>
        /// Kept per instance, but used only when this instance runs reload.
        /// </summary>
        private readonly Func<IConcurrentRepository<E>> _repoFactory;

        public CachedRepositoryBase(Func<IConcurrentRepository<E>> repoFactory)
        {
            if (repoFactory == null)
            {
                throw new ArgumentNullException("CachedRepositoryBase: factory nem lehet null!");
            }
               
            _repoFactory = repoFactory;

            // Only an instance built while no inner repository is set loads the cache; later ones,
            // even with another factory, keep the existing data.
            if (_repo == null)
            {
                reload();
            }
        }

        #region IRepository<E> Members

        public IList<E> GetAll(params Expression<Func<E, object>>[] includeProperties)
        {
            // Without include paths the cached list itself is returned, not a copy, so every
            // caller gets the same list object.
            if ((includeProperties == null) || (includeProperties.Length == 0))
                return _collection;

            IQueryable<E> query = AsQueryable();
            query = PerformInclusions(includeProperties, query);
            return query.ToList();
        }

        public IList<E> Find(Expression<Func<E, bool>> where, params Expression<Func<E, object>>[] includeProperties)
        {
            if ((includeProperties == null) || (includeProperties.Length == 0))
                return _collectionQuery.Where(where).ToList();

            IQueryable<E> query = AsQueryable();
            query = PerformInclusions(includeProperties, query);
            return query.Where(where).ToList();
        }

        public E SingleOrDefault(Expression<Func<E, bool>> where,
            params Expression<Func<E, object>>[] includeProperties)
        {
            // Both paths give null when zero or several entities match: SingleOrDefault throws
            // InvalidOperationException only for several matches, Single throws for none or
            // several, and the catch turns each throw into null.
            try
            {
                if ((includeProperties == null) || (includeProperties.Length == 0))
                    return _collectionQuery.SingleOrDefault(where);

                IQueryable<E> query = AsQueryable();
                query = PerformInclusions(includeProperties, query);
                return query.Single(where);
            }
            catch (InvalidOperationException)
            {
                return null;
            }
        }

        public E FirstOrDefault(Expression<Func<E, bool>> where,
            params Expression<Func<E, object>>[] includeProperties)
        {
            // With include paths First throws InvalidOperationException when nothing matches, and
            // the catch turns that into null, as FirstOrDefault gives on the other path.
            try
            {
                if ((includeProperties == null) || (includeProperties.Length == 0))
                    return _collectionQuery.FirstOrDefault(where);

                IQueryable<E> query = AsQueryable();
                query = PerformInclusions(includeProperties, query);
                return query.First(where);
            }
            catch (InvalidOperationException)
            {
                return null;
            }
        }

        public void Delete(E entity, params object[] keyValues)
        {
            throw new NotImplementedException("Ez egy readonly cache!");
        }

        public void Insert(E entity)
        {
            throw new NotImplementedException("Ez egy readonly cache!");
        }

        public void Update(E entity)
        {
            throw new NotImplementedException("Ez egy readonly cache!");
        }
        #endregion
        #region IDisposable Members

        public void Dispose()
        {
            // Ne csináljunk semmit sem
        }

        #endregion

        public void reload()
        {
            // The lock makes concurrent reloads for the same E run one after another.
            lock (_synchLock)
            {
                try
                {
                    // Each reload builds a fresh inner repository with this instance's factory; a
                    // null result counts as a failure.
                    _repo = _repoFactory();
                    if (_repo == null)
                    {
                        throw new ApplicationException("CachedRepositoryBase: factory null-t adott!");
                    }

                    _collection = _repo.GetAll();
                    _collectionEnum = _collection;
                    _collectionQuery = _collectionEnum.AsQueryable();
                }
                catch (Exception e)
                {
                    // Failures are logged and then rethrown, so the constructor or caller still
                    // sees the original exception.
                    Logolas.Instance.Error("CachedRepositoryBase reload hiba!", e);
                    throw;
                }
            }
        }
        #region Private utils

        private static IQueryable<E> PerformInclusions(
IEnumerable<Expression<Func<E, object>>> includeProperties,
IQueryable<E> query)
        {
            // Folds each include expression onto the query in turn: with two paths the result is
            // query.Include(p1).Include(p2).
            return includeProperties.Aggregate
          (query, (current, includeProperty) => current.Include(includeProperty));
        }

        private IQueryable<E> AsQueryable()
        {
            return _collectionQuery;
        }

        #endregion

        public OperationStatus ExecuteStoreCommand(string cmdText, params object[] parameters)
        {
            throw new NotImplementedException("Ez egy readonly cache!");
        }
    }
}
