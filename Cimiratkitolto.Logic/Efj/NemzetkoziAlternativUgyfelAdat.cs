/*
 * Maps an alternativ_adatok element whose nine child elements, each named felado_ plus a 2 suffix,
 * become string properties. No conversion or validation is done, so values pass through
 * serialization exactly as set.
 */
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    [XmlRoot("alternativ_adatok")]
    public class NemzetkoziAlternativUgyfelAdat
    {
        [XmlElement("felado_nev2")]
        public string FeladoNev2 { get; set; }

        /// <summary>
        /// Bound to felado_szervezet2 even though the property name has no 2 suffix, so renaming
        /// must keep the attribute.
        /// </summary>
        [XmlElement("felado_szervezet2")]
        public string FeladoSzervezet { get; set; }

        [XmlElement("felado_orsz2")]
        public string FeladoOrszag2 { get; set; }

        [XmlElement("felado_irsz2")]
        public string FeladoIrsz2 { get; set; }

        [XmlElement("felado_hely2")]
        public string FeladoHelyseg2 { get; set; }

        [XmlElement("felado_kozelebbi_cim2")]
        public string FeladoKozelebbiCim2 { get; set; }

        [XmlElement("felado_kozterulet_nev2")]
        public string FeladoKozteruletNev2 { get; set; }

        [XmlElement("felado_kozterulet_jelleg2")]
        public string FeladoKozteruletJelleg2 { get; set; }

        [XmlElement("felado_hazszam2")]
        public string FeladoHazszam2 { get; set; }
    }
}
