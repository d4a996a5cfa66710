namespace Cimiratkitolto.Logic.Download
{
    /// <summary>
    /// A letöltést végző szolgáltatás állapotait tartalmazó enumerálás.
    /// </summary>
    public enum DownloadState
    {
        /// <summary>
        /// Még nem indult el a letöltés.
        /// </summary>
        NotStarted,
        /// <summary>
        /// Várakozik a letöltés a letöltések végére.
        /// </summary>
        Waiting,
        /// <summary>
        /// A letöltés folyamatban van.
        /// </summary>
        Downloading,
        /// <summary>
        /// A letöltés befejeződött.
        /// </summary>
        Completed,
        /// <summary>
        /// Hiba történt a letöltés alatt.
        /// </summary>
        Error,
        /// <summary>
        /// A letöltés meg lett szakítva egyébként.
        /// </summary>
        Cancelled
    }
}
