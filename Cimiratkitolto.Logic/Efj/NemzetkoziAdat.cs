/*
 * Maps the efj_adatok element: software and type are plain strings, while the closing time is a
 * DateTime serialized only through a string property in yyMMdd_HHmmss form.
 */
using System;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    [XmlRoot("efj_adatok")]
    public class NemzetkoziAdat
    {
        [XmlIgnore]
        public DateTime EfjZaras { get; set; }

        [XmlElement("efj_zaras")]
        public string EfjZarasStr
        {
            get
            {
                return EfjZaras.ToString("yyMMdd_HHmmss");
            }
            set
            {
                // ParseExact throws on any text not matching the pattern exactly, so deserializing
                // a malformed efj_zaras fails; null means the current culture.
                EfjZaras = DateTime.ParseExact(value, "yyMMdd_HHmmss", null);
            }
        }

        [XmlElement("efj_szoftver")]
        public string EfjSzoftver { get; set; }

        [XmlElement("efj_tipus")]
        public string EjfTipus { get; set; }
    }
}
