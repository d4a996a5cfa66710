namespace Cimiratkitolto.Model
{
    /// <summary>
    /// Contact data remembered for transport orders and forecasts.
    /// </summary>
    public class MegrendelesBeallitasok
    {
        public string KapcsolattartoNev { get; set; }
        public string KapcsolattartoTelefon { get; set; }
        public string KapcsolattartoMobiltelefon { get; set; }
        public string MasolatEmail { get; set; }
        public string BeszallitoPostahely { get; set; }
    }
}
