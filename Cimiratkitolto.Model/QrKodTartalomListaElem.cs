/*
 * One QR content option holding its Tipus, whether it is selected, and its Sorszam.
 */
namespace Cimiratkitolto.Model
{
    public class QrKodTartalomListaElem
    {
        public QrKodTartalomTipus Tipus { get; set; }
        public bool Kivalasztva { get; set; }
        public int Sorszam { get; set; }
    }
}
