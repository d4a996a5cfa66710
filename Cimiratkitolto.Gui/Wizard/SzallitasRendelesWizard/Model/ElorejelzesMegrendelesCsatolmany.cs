/*
 * Plain XML data contract: XmlSerializer maps each property to a child element of an unqualified
 * root named "szallitas_rendeles", and nothing here fills, checks or formats the values. Date and
 * time travel as strings, so their format is whatever the caller puts in. Int flags and counts are
 * value types, so they are always written, as 0 when unset. A null string property is left out of
 * the output entirely.
 */
using System;
using System.Xml.Serialization;

namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    [Serializable]
    [XmlRoot(ElementName = "szallitas_rendeles", Namespace = "", IsNullable = false)]
    [XmlType(AnonymousType = true)]
    public class ElorejelzesMegrendelesCsatolmany
    {
        [XmlElement(ElementName = "muvelet")]
        public string Muvelet { get; set; }

        [XmlElement(ElementName = "felvevo_hely")]
        public string FelvevoHely { get; set; }

        /// <summary>
        /// Stored as text, so no date format is enforced here.
        /// </summary>
        [XmlElement(ElementName = "atvetel_datum")]
        public string AtvetelDatum { get; set; }
        [XmlElement(ElementName = "atvetel_idopont")]
        public string AtvetelIdopont { get; set; }
        [XmlElement(ElementName = "szallitas")]
        public string Szallitas { get; set; }
        /// <summary>
        /// Defaults to 0 and is written even when never assigned, unlike null strings.
        /// </summary>
        [XmlElement(ElementName = "kg40_alatt")]
        public int Kg40Alatt { get; set; }
        [XmlElement(ElementName = "kg40_felett")]
        public int Kg40Felett { get; set; }
        [XmlElement(ElementName = "raklapos")]
        public int Raklapos { get; set; }
        [XmlElement(ElementName = "raklap_tulmeret")]
        public int RaklapTulmeret { get; set; }
        [XmlElement(ElementName = "raklapcsere")]
        public int Raklapcsere { get; set; }
        [XmlElement(ElementName = "egyedi_kez")]
        public int EgyediKez { get; set; }
        [XmlElement(ElementName = "extra_kez")]
        public int ExtraKez { get; set; }
        [XmlElement(ElementName = "ejszaka")]
        public int Ejszaka { get; set; }
        [XmlElement(ElementName = "megjegyzes")]
        public string Megjegyzes { get; set; }
        [XmlElement(ElementName = "felado_nev")]
        public string FeladoNev { get; set; }
        [XmlElement(ElementName = "felado_cim")]
        public string FeladoCim { get; set; }
        [XmlElement(ElementName = "besz_posta")]
        public string BeszPosta { get; set; }
        [XmlElement(ElementName = "felado_email")]
        public string FeladoEmail { get; set; }
        [XmlElement(ElementName = "kapcsolattarto_nev")]
        public string KapcsolattartoNev { get; set; }
        [XmlElement(ElementName = "kapcsolattarto_tel")]
        public string KapcsolattartoTel { get; set; }
        [XmlElement(ElementName = "szallitas_email")]
        public string SzallitasEmail { get; set; }
        [XmlElement(ElementName = "cimirat_nyomtat")]
        public string CimiratNyomtat { get; set; }
    }
}
