/*
 * Integer X and Y offsets plus an IsAllo flag, stored without any validation.
 */
namespace Cimiratkitolto.Model
{
    public class TertivevenyBeallitasok
    {
        public int XEltolas { get; set; }

        public int YEltolas { get; set; }
        public bool IsAllo { get; set; }
    }
}
