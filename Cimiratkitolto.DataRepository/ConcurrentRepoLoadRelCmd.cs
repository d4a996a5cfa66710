/*
 * Wraps one EF reference-navigation load as a command, so ConcurrentRepoTry.Load can run it inside
 * its retry loop; it returns null because Load fills the entry in place.
 */
using System.Data.Entity.Infrastructure;

namespace Cimiratkitolto.DataRepository
{
    internal class ConcurrentRepoLoadRelCmd<E, R> : ConcurrentRepoCommandBase 
        where E : class
    {
        private readonly DbReferenceEntry<E, R> _entry;

        public ConcurrentRepoLoadRelCmd(DbReferenceEntry<E, R> entry)
        {
            _entry = entry;
        }

        public override object Execute()
        {
            _entry.Load();
            return null;
        }
    }
}
