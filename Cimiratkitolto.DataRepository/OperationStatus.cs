namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Result of a store command; CachedRepositoryBase.ExecuteStoreCommand declares it and, being a
    /// read-only cache, never returns one.
    /// </summary>
    public class OperationStatus
    {
    }
}
