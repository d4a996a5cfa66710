/*
 * Ignores pFile: every call returns a new GlobalDataContext.
 */
namespace Cimiratkitolto.DataRepository
{
    class GlobalContextFactory : IDbContextFactory
    {
        public ContextBase CreateContext(string pFile)
        {
            return new GlobalDataContext();
        }
    }
}
