/*
 * Maps the ugyfel_adatok element to fourteen string properties: thirteen felado_ child elements
 * plus varhato_feladas_datum. XmlSerializer omits any property left null, so unset fields simply
 * don't appear in the output, and no value is checked or converted.
 */
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    [XmlRoot("ugyfel_adatok")]
    public class NemzetkoziUgyfelAdat
    {
        [XmlElement("felado_vevokod")]
        public string FeladoVevoKod { get; set; }

        [XmlElement("felado_nev")]
        public string FeladoNev { get; set; }

        [XmlElement("felado_szervezet")]
        public string FeladoSzervezet { get; set; }

        [XmlElement("felado_megallapodas")]
        public string FeladoMegallapodas { get; set; }

        [XmlElement("felado_megjegyzes")]
        public string FeladoMegjegyzes { get; set; }

        [XmlElement("felado_szamlaszam")]
        public string FeladoSzamlaszam { get; set; }

        [XmlElement("felado_orsz")]
        public string FeladoOrszag { get; set; }

        [XmlElement("felado_irsz")]
        public string FeladoIrsz { get; set; }

        [XmlElement("felado_hely")]
        public string FeladoHelyseg { get; set; }

        [XmlElement("felado_kozelebbi_cim")]
        public string FeladoKozelebbiCim { get; set; }

        [XmlElement("felado_kozterulet_nev")]
        public string FeladoKozteruletNev { get; set; }

        [XmlElement("felado_kozterulet_jelleg")]
        public string FeladoKozteruletJelleg { get; set; }

        [XmlElement("felado_hazszam")]
        public string FeladoHazszam { get; set; }

        /// <summary>
        /// Kept as a plain string, so unlike efj_zaras in NemzetkoziAdat, no date format is parsed
        /// or enforced here.
        /// </summary>
        [XmlElement("varhato_feladas_datum")]
        public string VarhatFeladasiDatum { get; set; }
    }
}
