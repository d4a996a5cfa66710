/*
 * Builds the text content for a QR code of one Kuldemeny from the QR settings. Selected content
 * items are taken in Sorszam order and joined with newlines. The settings are loaded on first use
 * and kept for the life of the manager.
 */
#region

using System;
using System.Drawing;
using System.Linq;
using Cimiratkitolto.Model;

#endregion

namespace Cimiratkitolto.Logic
{
    public class QrKodManager
    {
        private Func<string, Bitmap> _generateFunc;
        private QrKodBeallitasok _beallitasok;

        public QrKodManager(Func<string, Bitmap> pGenerateFunc)
        {
            _generateFunc = pGenerateFunc;
        }

        public string GetQrCodeImage(Kuldemeny kuldemeny)
        {
            // Settings are read once, so later changes to them are not seen by this instance.
            if (_beallitasok == null)
            {
                BeallitasokManager beallitasokManager = new BeallitasokManager();
                _beallitasok = beallitasokManager.GetQrKodBeallitasok();
            }
            string tartalom = string.Empty;
            foreach (QrKodTartalomListaElem elem in _beallitasok.Tartalom.OrderBy(x => x.Sorszam))
            {
                string elem_tartalom = string.Empty;

                if (elem.Kivalasztva)
                {
                    switch (elem.Tipus)
                    {
                        case QrKodTartalomTipus.Csomagazonosito:
                            elem_tartalom = kuldemeny.Azonosito;
                            break;
                        case QrKodTartalomTipus.Ugyfeladat1:
                            elem_tartalom = kuldemeny.UgyfelAdat1;
                            break;
                        case QrKodTartalomTipus.Ugyfeladat2:
                            elem_tartalom = kuldemeny.UgyfelAdat2;
                            break;
                        case QrKodTartalomTipus.SzabadSzoveg:
                            elem_tartalom = _beallitasok.SzabadSzoveg;
                            break;
                    }

                    // Null or empty values are skipped, so no blank lines appear. For example,
                    // Azonosito "A1", an empty UgyfelAdat1 and free text "X" give "A1\nX". If no
                    // item is selected, the result is an empty string.
                    if (!string.IsNullOrEmpty(elem_tartalom))
                    {
                        tartalom += string.IsNullOrEmpty(tartalom) ? elem_tartalom : "\n" + elem_tartalom;
                    }
                }
            }
            return tartalom;
        }
    }
}
