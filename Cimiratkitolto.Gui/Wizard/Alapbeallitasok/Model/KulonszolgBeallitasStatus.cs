/*
 * Declares three status values, numbered 0 to 2 in declaration order.
 */
namespace Cimiratkitolto.Gui.Wizard.Alapbeallitasok.Model
{
    public enum KulonszolgBeallitasStatus
    {
        Megjelenhet,
        Tiltott,
        Kivalasztott
    }
}
