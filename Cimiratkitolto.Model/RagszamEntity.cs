/*
 * Row with integer Kezdo, Zaro and Utolso values, a validity window from ErvTol to ErvIg and a
 * Kategoria, linked to one TorzsadatVerziokEntity.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Cimiratkitolto.Model
{
    public class RagszamEntity
    {
        [Key]
        public long id { get; set; }
        public int Kezdo { get; set; }
        public int Zaro { get; set; }
        public long TorzsadatVerzioId { get; set; }
        public DateTime ErvTol { get; set; }
        public DateTime ErvIg { get; set; }
        public int Utolso { get; set; }

        /// <summary>
        /// ForeignKey binds this navigation to the TorzsadatVerzioId property instead of a column
        /// Entity Framework would infer.
        /// </summary>
        [ForeignKey("TorzsadatVerzioId")]
        public virtual TorzsadatVerziokEntity TorzsadatVerzio { get; set; }
        public int Kategoria { get; set; }

    }
}
