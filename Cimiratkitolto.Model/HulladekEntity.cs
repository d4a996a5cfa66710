using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// A waste kind that may be sent, keyed like the other master-data lists by objectname.
    /// </summary>
    public class HulladekEntity
    {
        [Key]
        public string objectname { get; set; }

        public string ewckod { get; set; }
        public string megnevezes { get; set; }
        public string rovidnev { get; set; }
    }
}
