/*
 * Adds FelvevohelyEntity items and finds one by name plus postcode.
 */
using Cimiratkitolto.Model;

namespace Cimiratkitolto.DataRepository
{
    public interface IFelvevohelyRepository
    {
        void Add(FelvevohelyEntity item);
        FelvevohelyEntity GetByNameAndIrsz(string name, string irsz);
    }
}
