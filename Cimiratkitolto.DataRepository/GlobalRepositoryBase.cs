/*
 * Narrows RepositoryBase2 to global handles, so a repository of this type can only be built over
 * an IGlobalDbContextHandle.
 */
using System.CodeDom;
using System.Linq.Expressions;

namespace Cimiratkitolto.DataRepository
{
    public class GlobalRepositoryBase<E> : RepositoryBase2<E>
        where E : class
    {
        public GlobalRepositoryBase(IGlobalDbContextHandle ctx)
            : base(ctx)
        {
        }
    }
}
