/*
 * Two explicitly numbered values; Nyitott, zero, is the default for unset fields.
 */
namespace Cimiratkitolto.Model {
    public enum FeladojegyzekAllapot {
        Nyitott = 0,
        Lezart = 1
    }
}
