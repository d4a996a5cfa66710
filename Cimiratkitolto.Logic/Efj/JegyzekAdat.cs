using Cimiratkitolto.Logic.Utils;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    /// <summary>
    /// One domestic e-FJ entry; elements are serialized in the order declared here.
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("jegyzek_adat")]
    public class JegyzekAdat : IJegyzekXml
    {
        [XmlElement("efj_adatok")]
        public Adat EfjAdat { get; set; }

        [XmlElement("ugyfel_adatok")]
        public UgyfelAdat UgyfelAdat { get; set; }

        [XmlElement("tomeges_adatok")]
        public TomegesAdat TomegesAdat { get; set; }

        [XmlIgnore]
        public bool IsInverz { get; set; }

        [XmlIgnore]
        public bool IsLehivasos { get; set; }

        /// <summary>
        /// Type letter of the file name: 'I' for an inverse entry, 'N' otherwise.
        /// </summary>
        [XmlIgnore]
        public char TipusChar { get => IsInverz ? 'I' : 'N'; }

        [XmlIgnore]
        public string FajlNev { get; set; }

        public override string ToString()
        {
            return this.XmlSerializeToString();
        }
    }
}
