/*
 * Opens the configured global database; ConcurrentRepoTry.openGlobalDb retries it and casts the
 * result to IGlobalDbContextHandle.
 */
namespace Cimiratkitolto.DataRepository
{
    class ConcurrentRepoOpenGlobalCmd : ConcurrentRepoCommandBase
    {
        public override object Execute()
        {
            return Config.Database.createGlobal();
        }
    }
}
