/*
 * Groups several jegyzek_adat entries under a jegyzek_adatok root with one osszesitett_jegyzekid,
 * and serializes itself to UTF-8 XML without a byte order mark for ToString.
 */
using Cimiratkitolto.Logic.Utils;
using System.Text;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    [System.Xml.Serialization.XmlRootAttribute("jegyzek_adatok")]
    public class NemzetkoziJegyzekAdatok : IJegyzekXml
    {
        [XmlElement("osszesitett_jegyzekid")]
        public string OsszesitettJegyzekId { get; set; }

        /// <summary>
        /// Each array item is written as a repeated jegyzek_adat element directly under the root,
        /// with no wrapper.
        /// </summary>
        [XmlElement("jegyzek_adat")]
        public NemzetkoziJegyzekAdat[] JegyzekdAdatok { get; set; }

        [XmlIgnore]
        public string FajlNev { get; set; }

        public override string ToString()
        {
            return this.XmlSerializeToString(new UTF8Encoding(false));
        }
    }
}
