/*
 * Opens a local database from a file name through the configured factory;
 * ConcurrentRepoTry.openLocalDb retries it and casts the result to ILocalDbContextHandle.
 */
namespace Cimiratkitolto.DataRepository
{
    class ConcurrentRepoOpenLocalCmd : ConcurrentRepoCommandBase
    {
        private readonly string _filename;

        public ConcurrentRepoOpenLocalCmd(string filename)
        {
            _filename = filename;
        }

        public override object Execute()
        {
            return Config.Database.createLocal(_filename);
        }
    }
}
