namespace Cimiratkitolto.Model
{
    /// <summary>
    /// Settings of the parcel wizard.
    /// </summary>
    public class KuldemenyVarazsloBeallitasok
    {
        public bool AutomatikusKuldemenyTipusValsztas { get; set; }
    }
}
