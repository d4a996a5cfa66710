using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// Lookup row keyed by the pair sLista and sKod, with a required sNev and optional sRovNev and
    /// sParam.
    /// </summary>
    public class ValasztasEntity
    {
        /// <summary>
        /// Column Order 1 and 2 fix the order of the two parts of the composite key, and MaxLength
        /// limits the column sizes.
        /// </summary>
        [Key, Column(Order = 1), Required, MaxLength(50)]
        public string sLista { get; set; }

        [Key, Column(Order = 2), Required, MaxLength(10)]
        public string sKod { get; set; }

        [Required, MaxLength(50)]
        public string sNev { get; set; }

        [MaxLength(20)]
        public string sRovNev { get; set; }

        [MaxLength(30)]
        public string sParam { get; set; }
    }
}
