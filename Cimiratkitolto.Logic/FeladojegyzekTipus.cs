namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Feladójegyzék típusok.
    /// </summary>
    public enum FeladojegyzekTipus
    {

        /// <summary>
        /// Normál feladójegyzék.
        /// </summary>
        Normal,

        /// <summary>
        /// Lehívásos feladó jegyzék
        /// </summary>
        Lehivasos,

        /// <summary>
        /// Postaszolgálati feladójegyzék.
        /// </summary>
        Postaszolgalati,
    }
}
