/*
 * Holds the business state of the shipment wizard for one registry. It keeps the registry it was
 * opened with, a preset recipient with a selected address, the print, email and Inverz flags,
 * fixed values for weight, value and cash on delivery, and the fee types that can be chosen.
 */
using Cimiratkitolto.Model;
using System.Collections.Generic;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Küldeményvarázsló üzleti logikája
    /// </summary>
    public class KuldemenyVarazslo
    {
        private Feladojegyzek _jegyzek;

        /// <summary>
        /// The registry is only stored here. The recipient is filled in at once, so Cimzett is not
        /// null after construction unless a caller sets it to null.
        /// </summary>
        public KuldemenyVarazslo(Feladojegyzek pJegyzek)
        {
            _jegyzek = pJegyzek;

            Cimzett = new Partner()
            {
                KivalasztottCim = new CimekEntity()
                {
                    Hazszam = "20",
                    Irsz = "1111",
                    Telepules = "Budapest",
                    Jelleg = "Utca",
                    KezbesitesiMod = "HA",
                    KozteruletNev = "Teszt"
                },
                Email = "teszt@mail.example",
                Nev = "Elek",
                PartnerKod = "Ref3334",
                Telefonszam = "30-0000000"
            };
        }
        public Partner Cimzett { get; set; }

        public string Azonosito { get { return string.Empty;} }

        public Szallitmany Szallitmany { get { return null; } }

        public bool CimiratNyomtatva { get; set; }
        public bool CimiratEmailKuldes { get; set; }
        public bool IsUjKuldemeny { get { return true; } }
        public int CimzettKuldemnyekSzama { get { return 0; } }

        public enum DijTipus { Darab, Vezer, Kisero }
        public DijTipus Tipus { get { return DijTipus.Darab; } }
        public bool Inverz { get; set; }

        public string SetTomeg(int pTomeg) { return string.Empty; }
        public int GetTomeg() { return 500; }

        public string SetErtek(int pErtek) { return string.Empty; }
        public int GetErtek() { return 500; }
       
        public string SetUtanvetel(int pUtanvetel) { return string.Empty; }
        public int GetUtanvetel() { return 500; }

        public List<Kuldemeny> GetValaszthatoKuldemenyek() { return null; }
        /// <summary>
        /// Only the Darab and Kisero fee types are offered; Vezer exists in the enum but is not in
        /// this list.
        /// </summary>
        public List<DijTipus> GetValszthatoTipusok() { return new List<DijTipus>() { DijTipus.Darab, DijTipus.Kisero }; }
        public int GetCimzettKuldemenyekSzama() { return 0; }
    }
}
