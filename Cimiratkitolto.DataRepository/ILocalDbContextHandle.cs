namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Handle of a context opened on a local database file (the company's data or its archive).
    /// </summary>
    public interface ILocalDbContextHandle : IDbContextHandle
    {
    }
}
