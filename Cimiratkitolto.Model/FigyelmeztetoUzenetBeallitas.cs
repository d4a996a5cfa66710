namespace Cimiratkitolto.Model
{
    /// <summary>
    /// When to warn about the tracking-number stock: on opening a list and/or on recording a
    /// parcel, once fewer than iDarab numbers are left or the range runs out within iNap days.
    /// </summary>
    public class FigyelmeztetoUzenetBeallitas
    {
        public bool bUjFeladojegyzekNyitasakor { get; set; }
        public bool bUjKuldemenyRogzitesekor { get; set; }
        public int iDarab { get; set; }
        public int iNap { get; set; }
    }
}
