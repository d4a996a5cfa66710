/*
 * Plain data holder for a customer's id, name, email, phone and mobile phone values.
 */
namespace Cimiratkitolto.Logic
{
    public class _Ugyfel
    {
        public string Id { get; set; }
        public string Nev { get; set; }
        public string Email { get; set; }
        public string Telefon { get; set; }
        public string Mobiltelefon { get; set; }
    }
}
