/*
 * Three explicitly numbered formats; Normal, zero, is the unset-field default.
 */
namespace Cimiratkitolto.Model {
    public enum NyomtatvanyFormatuma { 
        Normal = 0,
        TekercsEgymasAlatt = 1,
        TekercsEgymasMellett = 2,
    };
}
