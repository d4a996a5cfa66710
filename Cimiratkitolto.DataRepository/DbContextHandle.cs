/*
 * Owns one DbContext and hands it out through IDbContextHandle.get; the same class serves as both
 * the local and the global handle, and Dispose releases the context once.
 */
using System;
using System.Data.Entity;

namespace Cimiratkitolto.DataRepository
{
    class DbContextHandle : ILocalDbContextHandle, IDbContextHandle, IDisposable, IGlobalDbContextHandle
    {
        DbContext _ctx;

        public DbContextHandle(DbContext ctx)
        {
            if (ctx == null)
            {
                throw new ArgumentNullException("DbContextHandle hibás inicializálás!");
            }

            _ctx = ctx;
        }

        DbContext IDbContextHandle.get()
        {
            return _ctx;
        }

        public void Dispose()
        {
            if (_ctx != null)
            {
                _ctx.Dispose();
                // Clearing the field makes a second Dispose a no-op; get returns null afterwards.
                _ctx = null;
            }
            GC.SuppressFinalize(this);
        }
    }
}
