namespace Cimiratkitolto.Model
{
    /// <summary>
    /// One street read from a master-data file, waiting in the kozteruletek_temp staging table to
    /// be joined to its postcode row.
    /// </summary>
    public class Kozterulet_tempPOCO
    {
        public string KozteruletNev { get; set; }
        public string Jelleg { get; set; }
        public string Irsz { get; set; }
        public string Telepules { get; set; }
    }
}
