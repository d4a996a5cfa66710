/*
 * Six explicitly numbered states; Nincs, zero, is the default of any unset field.
 */
namespace Cimiratkitolto.Model {
    public enum EfjAllapot {
        Nincs = 0,
        Adathordozo = 1, 
        EmailSikeres = 2, 
        EmailSikertelen = 3,
        KozvetlenSikeres = 4,
        KozvetlenSikertelen = 5
    }
}
