/*
 * Stores a Szamlaszam string with its Tulajdonos under a 64-bit key Id.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    public class SzamlaszamEntity
    {
        [Key]
        public Int64 Id
        {
            get;
            set;
        }
        public String Szamlaszam
        {
            get;
            set;
        }
        public String Tulajdonos
        {
            get;
            set;
        }
    }
}
