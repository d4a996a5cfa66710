/*
 * Builds one domestic shipment record from an item and its dispatch list, as string-typed XML
 * elements. The constructor copies the item's fields and, when atfordit is set, swaps the
 * recipient fields for the list's sender data. Numbers are formatted with the invariant culture,
 * and zero amounts become empty elements. The parameterless constructor lets XmlSerializer create
 * the object, and the elements are written in their Order values, from 1 to 28.
 */
using System.Globalization;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    /// <summary>
    /// Serialization class for one domestic shipment record of the e-FJ, the domestic twin of
    /// NemzetkoziCsomag; properties are written in the element order given by each Order value.
    /// </summary>
    [XmlRoot("posta_csomag")]
    public class DalvorixCsomag
    {
        /// <summary>
        /// When atfordit is true the shipment is an inverse one: the dispatch list's sender becomes
        /// the recipient (the shipment's recipient fills the customer block of its own e-FJ), and
        /// customer data 1 and 2 are emptied.
        /// </summary>
        public DalvorixCsomag(Kuldemeny kuld, Feladojegyzek jegyzek, ISorszamProvider sorszamProvider, bool atfordit)
        {
            // Without a provider every record gets sequence number 1. With a provider, GetSorszam
            // is called once per record, so any sequence it keeps advances in construction order.
            Sorszam = sorszamProvider == null ? 1 : sorszamProvider.GetSorszam();
            Azonosito = kuld.Azonosito;

            // Each recipient field pairs with one sender field of the list, e.g. CimzettHazszam
            // takes FeladoHazszam when inverse and CimzettKozteruletHazszam otherwise.
            CimzettNev = atfordit ? jegyzek.FeladoNev : kuld.CimzettNev;
            CimzettIrsz = atfordit ? jegyzek.FeladoIranyitoszam : kuld.CimzettIranyitoszam;
            CimzettHely = atfordit ? jegyzek.FeladoTelepules : kuld.CimzettTelepules;
            CimzettKozteruletNev = atfordit ? jegyzek.FeladoKozteruletNev : kuld.CimzettKozteruletNev;
            CimzettKozteruletJelleg = atfordit ? jegyzek.FeladoJelleg : kuld.CimzettKozteruletJelleg;
            CimzettHazszam = atfordit ? jegyzek.FeladoHazszam : kuld.CimzettKozteruletHazszam;
            CimzettKozelebbiCim = atfordit ? jegyzek.FeladoTeljeKozelebbiCim : kuld.CimzettCim;
            CimzettEmail = atfordit ? jegyzek.FeladoEmail : kuld.CimzettEmail;
            CimzettTelefon = atfordit ? jegyzek.FeladoTelefonszam : kuld.CimzettTelefon;

            // Empty strings rather than null, so XmlSerializer still writes ugyfeladat1 and
            // ugyfeladat2 as empty elements instead of leaving them out.
            Ugyfeladat1 = atfordit ? "" : kuld.UgyfelAdat1;
            Ugyfeladat2 = atfordit ? "" : kuld.UgyfelAdat2;

            // SecId is only filled for inverse items that belong to a base item on the list.
            SecId = string.Empty;
            // Without a linked base item, or for a non-inverse record, SecId stays empty and
            // sec_id is still written, as an empty element.
            if (atfordit && kuld.KapcsolodoAlapKuldemeny != null)
            {
                SecId = kuld.KapcsolodoAlapKuldemeny.Azonosito;
            }

            Alapszolg = kuld.Alapszolgaltatas;
            // The invariant culture keeps '.' as the decimal separator whatever the machine's
            // locale, e.g. 1.5 is written as "1.5", not "1,5".
            Suly = kuld.Tomeg.ToString(CultureInfo.InvariantCulture);
            // A null service list becomes empty, doubled commas are collapsed and commas at either
            // end are trimmed, e.g. "A,,B," becomes "A,B".
            Kulonszolgok = (kuld.Szolgaltatasok ?? string.Empty).Replace(",,", ",").Trim(new char[] { ',' });

            // When the flag is set, the increased cash-on-delivery amount is used instead of the
            // plain one; zero means no cash on delivery and leaves the element empty.
            var valodiUtanvetel = kuld.IsFizDijalNoveltUv ? kuld.FizDijjalNoveltUv : kuld.Utanvetel;
            // For example, an amount of 2500 gives "2500", while 0 leaves uv_osszeg empty to mark
            // no cash on delivery.
            UvOsszeg = valodiUtanvetel == 0m ? string.Empty : valodiUtanvetel.ToString(CultureInfo.InvariantCulture);
            EnyOsszeg = kuld.Ertek == 0m ? string.Empty : kuld.Ertek.ToString(CultureInfo.InvariantCulture);

            Meret = kuld.MeretKategoria;
            FeladasiDij = kuld.FizDij.ToString(CultureInfo.InvariantCulture);
            Idoablak = kuld.Idoablak;
            Fixnap = kuld.Fixnap;
            OrzesiIdo = kuld.OrzesiIdo;
            Hulladek = kuld.Hulladek;
            // A missing shipment number is written as an empty element.
            SzallitmanySorszam = kuld.SzallitmanySorszam.HasValue ? kuld.SzallitmanySorszam.Value.ToString() : string.Empty;
            EgyebMegjegyzes = kuld.Megjegyzes;
            KezbHely = kuld.KezbHely;
        }

        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to create the object when reading
        /// the XML.
        /// </summary>
        public DalvorixCsomag()
        {
        }

        /// <summary>
        /// Once one serialized member has an Order, XmlSerializer requires every serialized member
        /// to have one, so a new property needs its own Order value.
        /// </summary>
        [XmlElement("sorszam", Order = 1)]
        public int Sorszam { get; set; }

        [XmlElement("azonosito", Order = 2)]
        public string Azonosito { get; set; }

        [XmlElement("cimzett_nev", Order = 3)]
        public string CimzettNev { get; set; }

        [XmlElement("cimzett_irsz", Order = 4)]
        public string CimzettIrsz { get; set; }

        [XmlElement("cimzett_hely", Order = 5)]
        public string CimzettHely { get; set; }

        [XmlElement("cimzett_kozterulet_nev", Order = 6)]
        public string CimzettKozteruletNev { get; set; }

        [XmlElement("cimzett_kozterulet_jelleg", Order = 7)]
        public string CimzettKozteruletJelleg { get; set; }

        [XmlElement("cimzett_hazszam", Order = 8)]
        public string CimzettHazszam { get; set; }

        [XmlElement("cimzett_kozelebbi_cim", Order = 9)]
        public string CimzettKozelebbiCim { get; set; }

        [XmlElement("cimzett_email", Order = 10)]
        public string CimzettEmail { get; set; }

        [XmlElement("cimzett_telefon", Order = 11)]
        public string CimzettTelefon { get; set; }

        [XmlElement("ugyfeladat1", Order = 12)]
        public string Ugyfeladat1 { get; set; }

        [XmlElement("ugyfeladat2", Order = 13)]
        public string Ugyfeladat2 { get; set; }

        [XmlElement("alapszolg", Order = 14)]
        public string Alapszolg { get; set; }

        [XmlElement("suly", Order = 15)]
        public string Suly { get; set; }

        [XmlElement("kulonszolgok", Order = 16)]
        public string Kulonszolgok { get; set; }

        [XmlElement("uv_osszeg", Order = 17)]
        public string UvOsszeg { get; set; }

        [XmlElement("eny_osszeg", Order = 18)]
        public string EnyOsszeg { get; set; }

        [XmlElement("meret", Order = 19)]
        public string Meret { get; set; }

        [XmlElement("feladasi_dij", Order = 20)]
        public string FeladasiDij { get; set; }

        [XmlElement("idoablak", Order = 21)]
        public string Idoablak { get; set; }

        [XmlElement("fixnap", Order = 22)]
        public string Fixnap { get; set; }

        [XmlElement("orzesi_ido", Order = 23)]
        public string OrzesiIdo { get; set; }

        [XmlElement("hulladek", Order = 24)]
        public string Hulladek { get; set; }

        [XmlElement("szallitmany_sorszam", Order = 25)]
        public string SzallitmanySorszam { get; set; }

        [XmlElement("egyeb_megj", Order = 26)]
        public string EgyebMegjegyzes { get; set; }

        [XmlElement("kezb_hely", Order = 27)]
        public string KezbHely { get; set; }

        /// <summary>
        /// sec_id comes last in the element order, after kezb_hely, even though the constructor
        /// fills it earlier.
        /// </summary>
        [XmlElement("sec_id", Order = 28)]
        public string SecId { get; set; }
    }
}
