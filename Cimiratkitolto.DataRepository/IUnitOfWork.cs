/*
 * A single Commit call that persists pending work as one unit.
 */
namespace Cimiratkitolto.DataRepository
{
    public interface IUnitOfWork
    {
        void Commit();
    }
}
