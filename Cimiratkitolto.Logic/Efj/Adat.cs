using System;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    /// <summary>
    /// Closing time and generating software of a domestic e-FJ; the domestic twin of NemzetkoziAdat.
    /// </summary>
    [XmlRoot("efj_adatok")]
    public class Adat
    {
        [XmlIgnore]
        public DateTime EfjZaras { get; set; }

        /// <summary>
        /// XML carries the time as yyMMdd_HHmmss, e.g. 240305_141500.
        /// </summary>
        [XmlElement("efj_zaras")]
        public string EfjZarasStr
        {
            get
            {
                return EfjZaras.ToString("yyMMdd_HHmmss");
            }
            set
            {
                EfjZaras = DateTime.ParseExact(value, "yyMMdd_HHmmss", null);
            }
        }

        [XmlElement("efj_szoftver")]
        public string EfjSzoftver { get; set; }
    }
}
