/*
 * Copies an existing consignment into a Feladojegyzek and returns an error text, or null on
 * success. A working Kuldemeny is built from a clone of the source entity, then goes through fee
 * loading, an address pre-check and address setting. If the pre-check offers an address and the
 * caller's callback accepts it, the copy is saved through that working object. Otherwise the copy
 * is handed to DalvorixJegyzek.KuldemenyMasolas. The Feladojegyzek is saved on success and reset
 * on error, and the working object is cancelled in the finally block once it exists.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using System;
using System.Linq;

namespace Cimiratkitolto.Logic
{
    public class KuldemenyMasolasManager
    {
        /// <summary>
        /// Visszadja, hogy hiba lett-e.
        /// </summary>
        public static string Masolas(Feladojegyzek feladojegyzek, Kuldemeny MasolandoKuldemeny, int darab, bool szallitmanyEgyuttesKezbesitese, bool utanvetelMasolasa, Func<string, bool> funcAtvarazslasKerdesSzukseges)
        {
            KuldemenyEntity kuldemenyEntity = MasolandoKuldemeny.GetEntity();

            Kuldemeny ujKuldemeny = null;
            string sHiba = null;

            try
            {
                KuldemenyEntity masolandoKuldemenyEntity = kuldemenyEntity.Clone() as KuldemenyEntity;
                ujKuldemeny = Kuldemeny.GetUjKuldemeny(feladojegyzek, masolandoKuldemenyEntity);
                
                ujKuldemeny.LoadDijszamitas(false, null, false, false);
                ujKuldemeny.ResetWizard();

                bool isPostaszolgalati = feladojegyzek.Megallapodas.IsPostaszolgalati;

                Partner partner = ujKuldemeny.GetPartner();
                bool atvarazsol = false;
                // isPostaszolgalati is passed by ref, so the pre-check may change the value that
                // SetCimadat receives below.
                string cim = ujKuldemeny.SetPreCimadat(partner, ref isPostaszolgalati);

                // The callback is asked only when the pre-check returns an address. When no
                // address comes back, atvarazsol stays false and the else branch runs.
                if (!string.IsNullOrEmpty(cim))
                {
                    atvarazsol = funcAtvarazslasKerdesSzukseges.Invoke(cim);

                    ujKuldemeny.AtvarazsolValasz(partner, atvarazsol);
                }

                ujKuldemeny.SetCimadat(partner, isPostaszolgalati, partner.KivalasztottCim.KezbesitesiMod);

                if (atvarazsol)
                {
                    // When the shipment has more than one item, exactly two items take the
                    // caller's szallitmanyEgyuttesKezbesitese, and more items keep the
                    // consignment's own SzallitmanyEgyutesKezbesitese.
                    if (ujKuldemeny.SzallitmanyKuldemenyekSzama > 1)
                    {   
                        ujKuldemeny.IsSzallitmanyKezelet = ujKuldemeny.SzallitmanyKuldemenyekSzama == 2 ? szallitmanyEgyuttesKezbesitese : ujKuldemeny.SzallitmanyEgyutesKezbesitese;
                    }
                    int tarifarend = 0;
                    ujKuldemeny.Dijszamitas(ref tarifarend, false);
                    // Picks the selectable basic service with the highest FizDij. If there is
                    // none, nothing is saved here, yet sHiba stays null and the Feladojegyzek is
                    // still saved.
                    KuldemenyEntity alapszolgEntity = ujKuldemeny.GetValasztahatoAlapszolgaltatasok().OrderByDescending(s => s.FizDij).FirstOrDefault();
                    if (alapszolgEntity != null)
                    {
                        // Passes one less than darab: 3 becomes 2 and 1 becomes 0, while 0 or a
                        // negative value passes unchanged.
                        int darabInt = darab >= 1 ? darab - 1 : darab;
                        ujKuldemeny.Mentes(szallitmanyEgyuttesKezbesitese, alapszolgEntity.SzolgValtozat, darabInt, utanvetelMasolasa, false);
                    }
                }
                else
                {
                    if (ujKuldemeny.SzallitmanyKuldemenyekSzama > 1)
                    {
                        ujKuldemeny.IsSzallitmanyKezelet = ujKuldemeny.SzallitmanyKuldemenyekSzama == 2 ? szallitmanyEgyuttesKezbesitese : ujKuldemeny.SzallitmanyEgyutesKezbesitese;
                    }

                    // Writes the resolved flag back to the source entity and to the parameter, so
                    // KuldemenyMasolas sees the same value; darab is passed in full on this path.
                    kuldemenyEntity.IsSzallitmanyKezelt = ujKuldemeny.IsSzallitmanyKezelet;
                    szallitmanyEgyuttesKezbesitese = ujKuldemeny.IsSzallitmanyKezelet;

                    sHiba = feladojegyzek.DalvorixJegyzek.KuldemenyMasolas(kuldemenyEntity, darab, szallitmanyEgyuttesKezbesitese, utanvetelMasolasa);
                }

                if (string.IsNullOrEmpty(sHiba))
                {
                    feladojegyzek.Save();
                }
                else
                {
                    ujKuldemeny.Megsem();
                    feladojegyzek.Reset();
                }
            }
            finally
            {
                // Runs on success, on error and on an exception alike. Exceptions are not caught,
                // so they reach the caller after this cleanup.
                if (ujKuldemeny != null)
                {
                    ujKuldemeny.Megsem();
                }
            }

            return sHiba;
        }
    }
}
