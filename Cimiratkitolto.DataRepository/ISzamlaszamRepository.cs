/*
 * Stores SzamlaszamEntity records: list all, fetch one by its string number, add one, or clear
 * them all.
 */
using Cimiratkitolto.Model;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface ISzamlaszamRepository
    {
        IList<SzamlaszamEntity> ListSzamlaszamok();
        SzamlaszamEntity GetSzamlszam(string pSzamlaszam);

        void Add(SzamlaszamEntity entity);
        void ClearSzamlaszamok();
    }
}
