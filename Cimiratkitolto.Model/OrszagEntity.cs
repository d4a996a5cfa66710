/*
 * Country row keyed by the string objectname rather than sOrszId, with several text fields and a
 * bShengeni flag.
 */
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    public class OrszagEntity
    {
        /// <summary>
        /// Only objectname is the key, so this mapping alone does not keep sOrszId unique.
        /// </summary>
        [Key]
        public string objectname { get; set; }

        public string sOrszId { get; set; }
        public string sNev { get; set; }
        public string sLevVszlt { get; set; }
        public string sCsomVszlt { get; set; }
        public string sEMSVszlt { get; set; }
        public string sFaxVszlt { get; set; }
        public string sTavVszlt { get; set; }
        public string sHivoKod { get; set; }
        public bool bShengeni { get; set; }
        public string sNevA { get; set; }
    }

}
