/*
 * Serializes its items as nemz_csomag elements inside a nyilvantartott_tetelek wrapper under the
 * tomeges_adatok root.
 */
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    [System.Xml.Serialization.XmlRootAttribute("tomeges_adatok")]
    public class NemzetkoziTomegesAdat
    {
        [XmlArray("nyilvantartott_tetelek")]
        [XmlArrayItem("nemz_csomag")]
        public NemzetkoziCsomag[] NyilvantartottTetelek { get; set; }
    }
}
