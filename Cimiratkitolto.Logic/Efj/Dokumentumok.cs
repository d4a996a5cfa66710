/*
 * Maps a permit number and a document name to child elements under a root named nemzetkozi_csomag.
 */
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    [XmlRoot("nemzetkozi_csomag")]
    public class Dokumentumok
    {
        [XmlElement("engedely_szama")]
        public string EngedelySzama { get; set; }

        [XmlElement("dok_nev")]
        public string DokumentumNeve { get; set; }
    }
}
