using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// A row of the local Feladok (senders) table. It is mapped in LocalDataContext but has no
    /// DbSet; it is reached through Set&lt;T&gt;().
    /// </summary>
    public class FeladokEntity
    {
        [Key]
        public long Id { get; set; }
        public string Nev { get; set; }
    }
}
