/*
 * Builds a ContextBase; Config passes a file name, connection string or empty string.
 */
namespace Cimiratkitolto.DataRepository
{
    public interface IDbContextFactory
    {
        ContextBase CreateContext(string pFileName);
    }
}
