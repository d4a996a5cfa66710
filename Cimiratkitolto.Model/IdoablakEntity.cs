using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// A delivery time window, keyed by objectname; every field is kept as the text read from
    /// the master-data file.
    /// </summary>
    public class IdoablakEntity
    {
        [Key]
        public string objectname { get; set; }

        public string intervallum { get; set; }
        public string soronkkezb { get; set; }
        public string oraszam { get; set; }
    }
}
