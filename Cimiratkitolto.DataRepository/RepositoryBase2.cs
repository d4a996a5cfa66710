/*
 * Provides generic query and change-tracking operations over one entity type for repositories that
 * derive from it. Each call asks the IDbContextHandle for a context through get() instead of
 * caching one. Reads build an IQueryable, chain eager-load Include calls onto it, and hand
 * execution to ConcurrentRepoTry. Writes only change tracking state and none of them call
 * SaveChanges, so the caller must save through the context.
 */
using System;
using Cimiratkitolto.Model;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Linq.Expressions;
using System.Data.Entity;

namespace Cimiratkitolto.DataRepository
{
    public abstract class RepositoryBase2<E> : IConcurrentRepository<E> where E : class
	{
		#region Declarations
		private IDbContextHandle _ctx;
        #endregion
        #region Constructor
		public RepositoryBase2(IDbContextHandle ctx)
		{
			this._ctx = ctx;
		}
        #endregion
        public IList<E> GetAll(params Expression<Func<E, object>>[] includeProperties)
        {
            IQueryable<E> query = AsQueryable();
            query = PerformInclusions(includeProperties, query);
            return ConcurrentRepoTry.Lekerdez<E>(query);
        }
        public IList<E> Find(Expression<Func<E, bool>> where, params Expression<Func<E, object>>[] includeProperties)
        {
            IQueryable<E> query = this.AsQueryable();
            query = PerformInclusions(includeProperties, query);
            return ConcurrentRepoTry.Lekerdez<E>(query.Where(where));
        }
        public E SingleOrDefault(Expression<Func<E, bool>> where, params Expression<Func<E, object>>[] includeProperties)
        {
            IQueryable<E> query = AsQueryable();
            query = PerformInclusions(includeProperties, query);
            return ConcurrentRepoTry.SingleOrDefault<E>(query, where);
        }
        public E FirstOrDefault(Expression<Func<E, bool>> where, params Expression<Func<E, object>>[] includeProperties)
        {
            IQueryable<E> query = AsQueryable();
            query = PerformInclusions(includeProperties, query);
            return ConcurrentRepoTry.FirstOrDefault<E>(query, where);
        }
		/// <summary>
		/// keyValues are used only when the entity is Detached: the tracked copy with those keys is
		/// looked up and removed instead, because Remove needs a tracked instance. An entity
		/// already marked Deleted returns early. Added, Unchanged or Modified entities are removed
		/// directly. If no tracked copy is found, nothing happens.
		/// </summary>
		public void Delete(E entity, params object[] keyValues)
		{
            var obj_entry = _ctx.get().Entry<E>(entity);
            if (obj_entry != null)
            {
                var set = _ctx.get().Set<E>();
                E attached = null;
                switch (obj_entry.State)
                {
                    case EntityState.Detached:
                        attached = ConcurrentRepoTry.Find<E>(set, keyValues);
                        break;

                    case EntityState.Deleted:
                        return;

                    default:
                        attached = entity;
                        break;
                }
                {
                    if (attached != null)
                        set.Remove(attached);
                }
            }
		}
		public void Insert(E entity)
		{
            _ctx.get().Set<E>().Add(entity);
		}
		/// <summary>
		/// Attaching and then setting Modified marks every property as changed, so the save writes
		/// all columns from this instance, including ones the caller never set. Attach throws if
		/// the context already tracks a different instance with the same key.
		/// </summary>
		public void Update(E entity)
		{
            _ctx.get().Set<E>().Attach(entity);
            this._ctx.get().Entry(entity).State = EntityState.Modified;
		}
		/// <summary>
		/// Only drops the reference to the handle; the context behind it is not disposed here.
		/// </summary>
		public void Dispose()
		{
			this._ctx = null;
		}
		/// <summary>
		/// Folds the expressions into chained Include calls. With two expressions a and b the
		/// result is query.Include(a).Include(b); an empty array returns query unchanged.
		/// </summary>
		private static IQueryable<E> PerformInclusions(
			IEnumerable<Expression<Func<E, object>>> includeProperties, IQueryable<E> query)
		{
			return includeProperties.
				Aggregate(query, (current, includeProperty) => current.Include(includeProperty));
		}
		private IQueryable<E> AsQueryable()
		{
            var dbset = _ctx.get().Set<E>();
            return (IQueryable<E>)dbset;
		}
        /// <summary>
        /// Explicitly loads a collection navigation of a tracked entity; a null expression does
        /// nothing. The overload below does the same for a single reference.
        /// </summary>
        public void LoadRelation<R>(E entity, Expression<Func<E, ICollection<R>>> includeProperty) where R : class
        {
            if (includeProperty != null)
            {
                ConcurrentRepoTry.Load<E, R>(_ctx.get().Entry<E>(entity).Collection<R>(includeProperty));
            }
        }

        public void LoadRelation<R>(E entity, Expression<Func<E, R>> includeProperty) where R : class
        {
            if (includeProperty != null)
            {
                ConcurrentRepoTry.Load<E, R>(_ctx.get().Entry<E>(entity).Reference<R>(includeProperty));
            }
        }
	}
}
