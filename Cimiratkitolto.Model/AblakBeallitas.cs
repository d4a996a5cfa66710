/*
 * Holds a width, a height and the IsMaximazed flag as plain values.
 */
namespace Cimiratkitolto.Model
{
    public class AblakBeallitas
    {
        public double Width { get; set; }
        public double Height { get; set; }
        public bool IsMaximazed { get; set; }
    }
}
