/*
 * Key-based settings store: read an entity or a typed value with a caller-given default, write by
 * key, or search with an expression.
 */
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Cimiratkitolto.DataRepository
{
    public interface IBeallitasokRepository 
    {
        BeallitasokEntity GetBeallitas(string kulcs);
        T GetErtek<T>(string kulcs, T defaultValue);
        void InsertOrUpdate(string kulcs, string ertek);
        IList<BeallitasokEntity> Find(Expression<Func<BeallitasokEntity, bool>> where);
    } 
}
