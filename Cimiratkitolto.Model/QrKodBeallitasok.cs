/*
 * QR code settings made of an IsAktiv flag, a list of content items and a free-text string;
 * Tartalom starts as null.
 */
using System.Collections.Generic;

namespace Cimiratkitolto.Model
{
    public class QrKodBeallitasok
    {
        public bool IsAktiv { get; set; }

        public List<QrKodTartalomListaElem> Tartalom { get; set; }
        public string SzabadSzoveg { get; set; }
    }
}
