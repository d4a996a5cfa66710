using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// One postcode and settlement pair of the global irszam table, with the streets under it.
    /// Szolg lists the postal services available there.
    /// </summary>
    public class IrszamEntity
    {
        [Key]
        public long Id { get; set; }
        public string Irsz { get; set; }
        public string Telepules { get; set; }
        public string Szolg { get; set; }

        /// <summary>
        /// Each street points back here through its IrszamId.
        /// </summary>
        public virtual ICollection<KozteruletEntity> Kozteruletek { get; set; }
    }
}
