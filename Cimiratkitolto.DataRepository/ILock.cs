/*
 * Lock contract whose acquire, release and check calls each return a bool.
 */
namespace Cimiratkitolto.DataRepository
{
    public interface ILock
    {
        bool aquire();
        bool release();
        bool isLocked();
    }
}
