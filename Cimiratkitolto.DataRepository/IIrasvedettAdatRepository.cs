/*
 * Writes IrasvedettAdatEntity records to the global or the local store, lists them, and reads the
 * last one, optionally by file name.
 */
using Cimiratkitolto.Model;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface IIrasvedettAdatRepository
    {
        void AddIrasvedettAdatToGlobal(IrasvedettAdatEntity pEntity);
        void AddIrasvedettAdatToLocal(IrasvedettAdatEntity pEntity);
        IList<IrasvedettAdatEntity> GetList();
        IrasvedettAdatEntity GetLast(string fajlNev = "");
    }
}
