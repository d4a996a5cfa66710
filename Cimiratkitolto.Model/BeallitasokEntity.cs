/*
 * Stores one setting as string text under its own unique string key.
 */
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    public class BeallitasokEntity
    {
        [Key]
        public string Kulcs { get; set; }
        [MaxLength]
        public string Ertek { get; set; }
    }
}
