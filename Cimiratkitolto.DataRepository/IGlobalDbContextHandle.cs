namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Handle of a context opened on the shared global database.
    /// </summary>
    public interface IGlobalDbContextHandle : IDbContextHandle
    {
    }
}
