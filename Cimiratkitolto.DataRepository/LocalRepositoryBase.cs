/*
 * Repository tied to the local database handle; all its behavior comes from RepositoryBase2.
 */
using System;
using System.Linq.Expressions;
using Cimiratkitolto.DataRepository.Common;

namespace Cimiratkitolto.DataRepository
{
	public class LocalRepositoryBase<E> : RepositoryBase2<E>, IDisposable
		where E : class
	{
		public LocalRepositoryBase(ILocalDbContextHandle ctx)
			: base(ctx)
		{
		}
	}
}
