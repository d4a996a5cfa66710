namespace Cimiratkitolto.Model
{
    /// <summary>
    /// The choices made when the last list was opened, offered again for the next one. Szamlaszam
    /// holds "Készpénzes" for cash payment.
    /// </summary>
    public class FeladojegyzekBeallitas
    {
        public int Akcio { get; set; }
        public string MegallapodasAzonosito { get; set; }
        public string Felvevohely { get; set; }
        public string Szamlaszam { get; set; }
        public long PartnerId { get; set; }
        public long CimId { get; set; }
    }
}
