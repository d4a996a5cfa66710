using Cimiratkitolto.Logic.Utils;
using System.Text;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    /// <summary>
    /// Root of the combined domestic file holding the summary id and the inverse entries.
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("jegyzek_adatok")]
    public class JegyzekAdatok : IJegyzekXml
    {
        [XmlElement("osszesitett_jegyzekid")]
        public string OsszesitettJegyzekId { get; set; }

        [XmlElement("jegyzek_adat")]
        public JegyzekAdat[] JegyzekdAdatok { get; set; }

        [XmlIgnore]
        public string FajlNev { get; set; }

        public override string ToString()
        {
            return this.XmlSerializeToString();
        }
    }
}
