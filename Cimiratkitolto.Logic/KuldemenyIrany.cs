namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// A Nemzetközi Fordított Küldeményírány (KFI) attribútum érteke.
    /// </summary>
    public enum KuldemenyIrany
    {
        /// <summary>
        /// Fordított irányú.
        /// </summary>        
        Inverz = 0,

        /// <summary>
        /// Lehívásos.
        /// </summary>
        Lehivasos = 1,

        /// <summary>
        /// Normál fordítottal
        /// </summary>
        NormalInverzzel = 2,

        /// <summary>
        /// Normál nélküle
        /// </summary>
        NormalInverzNelkul = 3
    }
}
