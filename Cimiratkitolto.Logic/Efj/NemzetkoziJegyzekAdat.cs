/*
 * Forms the jegyzek_adat root, grouping the efj_adatok, ugyfel_adatok, alternativ_adatok,
 * szamlazasi_adatok and tomeges_adatok sections. It implements IJegyzekXml with a fixed type
 * character and a file name that stays out of the XML.
 */
using Cimiratkitolto.Logic.Utils;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    [System.Xml.Serialization.XmlRootAttribute("jegyzek_adat")]
    public class NemzetkoziJegyzekAdat : IJegyzekXml
    {
        [XmlElement("efj_adatok")]
        public NemzetkoziAdat EfjAdat { get; set; }

        [XmlElement("ugyfel_adatok")]
        public NemzetkoziUgyfelAdat UgyfelAdat { get; set; }

        [XmlElement("alternativ_adatok")]
        public NemzetkoziAlternativUgyfelAdat AlternativUgyfelAdat { get; set; }

        [XmlElement("szamlazasi_adatok")]
        public NemzetkoziSzamlazasiAdat SzamlazasiAdatok { get; set; }

        [XmlElement("tomeges_adatok")]
        public NemzetkoziTomegesAdat TomegesAdat { get; set; }

        /// <summary>
        /// Always 'N' for this type and excluded from serialization.
        /// </summary>
        [XmlIgnore]
        public char TipusChar { get => 'N'; }

        [XmlIgnore]
        public string FajlNev { get; set; }

        public override string ToString()
        {
            // ToString returns the serialized XML, using UTF-8 without a byte order mark.
            return this.XmlSerializeToString(new System.Text.UTF8Encoding(false));
        }
    }
}
