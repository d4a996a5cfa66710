/*
 * Maps six aru_ and vam_ fields to string properties under a root named nemzetkozi_csomag, the
 * same root name Dokumentumok uses. aru_db, aru_ertek and aru_suly stay text, so no numeric format
 * is checked.
 */
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
    [XmlRoot("nemzetkozi_csomag")]
    public class Vamadatok
    {
        [XmlElement("aru_db")]
        public string AruDarab { get; set; }

        [XmlElement("aru_nev")]
        public string AruNev { get; set; }

        [XmlElement("aru_ertek")]
        public string AruErtek { get; set; }

        [XmlElement("vam_tarifakod")]
        public string VamTarifaKod { get; set; }

        [XmlElement("aru_orszag")]
        public string AruOrszag { get; set; }

        [XmlElement("aru_suly")]
        public string AruSuly { get; set; }
    }
}
