using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    /// <summary>
    /// Each registered item becomes a posta_csomag element inside nyilvantartott_tetelek.
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("tomeges_adatok")]
    public class TomegesAdat
    {
        [XmlArray("nyilvantartott_tetelek")]
        [XmlArrayItem("posta_csomag")]
        public DalvorixCsomag[] NyilvantartottTetelek { get; set; }
    }
}
