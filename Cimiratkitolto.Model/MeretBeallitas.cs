/*
 * Holds a Kategoria string together with three integer values X, Y and Z, with no checks on any of
 * them.
 */
namespace Cimiratkitolto.Model
{
    public class MeretBeallitas
    {
        public string Kategoria { get; set; }
        public int X { get; set; }
        public int Y { get; set; }
        public int Z { get; set; }
    }
}
