/*
 * Lists, adds, fetches by long id and deletes FelhasznaloEntity records.
 */
using Cimiratkitolto.Model;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface IFelhasznaloRepository
    {
        IList<FelhasznaloEntity> ListFelhasznalok();
        void AddFelhasznalo(FelhasznaloEntity pFelhasznalo);
        FelhasznaloEntity GetFelhasznalo(long id);
        void DeleteFelhasznalo(FelhasznaloEntity pFelhasznalo);
    }

}
