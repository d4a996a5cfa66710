using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// A street of one settlement (Kozteruletek table): its name and kind, e.g. "Petőfi" and "utca".
    /// </summary>
    public class KozteruletEntity
    {
        [Key]
        public long Id { get; set; }
        public string KozteruletNev { get; set; }
        public string Jelleg { get; set; }
        public long IrszamId { get; set; }

        /// <summary>
        /// The postcode and settlement row the street belongs to, through IrszamId.
        /// </summary>
        public virtual IrszamEntity Telepules { get; set; }
    }
}
