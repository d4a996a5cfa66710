/*
 * Row keyed by the string objectname, with sValutanemId, sNev, sTipus and sJel text fields.
 */
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    public class ValutaEntity
    {
        [Key]
        public string objectname { get; set; }
        public string sValutanemId { get; set; }
        public string sNev { get; set; }
        public string sTipus { get; set; }
        public string sJel { get; set; }
    }

}
