/*
 * Disposable wrapper that hands out its underlying Entity Framework DbContext.
 */
using System;
using System.Data.Entity;

namespace Cimiratkitolto.DataRepository
{
    public interface IDbContextHandle : IDisposable
    {
        DbContext get();
    }
}
