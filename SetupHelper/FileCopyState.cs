namespace SetupHelper
{
    /// <summary>
    /// The progress numbers BackUpManager reports: 1 for each file copied (a FileInfo), 2 for each file
    /// packed into the zip (a FileInfo) and 3 for each zip entry written or extracted (its name).
    /// </summary>
    public enum FileCopyState
    {
        Fogadas = 1,
        Visszaallitas = 2,
        Biztositas = 3
    }
}
