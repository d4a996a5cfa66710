using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// A kind of public place (utca, út, tér ...) from the global Jellegek table.
    /// </summary>
    public class JellegEntity
    {
        [Key]
        public long Id { get; set; }
        public string Nev { get; set; }
    }
}
