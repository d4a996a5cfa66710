/*
 * Three explicitly numbered values; same-named EfjAllapot members carry different numbers, so
 * casting between them mismatches.
 */
namespace Cimiratkitolto.Model {
    public enum EfjCsatorna {
        Adathordozo = 0,
        Email = 1,
        Kozvetlen = 2
    }
}
