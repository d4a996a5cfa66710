/*
 * Maps the szamlazasi_adatok element's five szamla_ children to string properties, with no
 * conversion or validation of their values.
 */
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    [XmlRoot("szamlazasi_adatok")]
    public class NemzetkoziSzamlazasiAdat
    {
        [XmlElement("szamla_nev")]
        public string SzamlaNev { get; set; }

        [XmlElement("szamla_irsz")]
        public string SzamlaIrszam { get; set; }

        [XmlElement("szamla_hely")]
        public string Szamlahely { get; set; }

        [XmlElement("szamla_kozelebbi_cim")]
        public string SzamlaKozelebbiCim { get; set; }

        [XmlElement("szamla_adoszam")]
        public string SzamlaAdoszam { get; set; }
    }
}
