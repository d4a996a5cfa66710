/*
 * One-method callback contract; implementers receive a boolean through KuldesVege.
 */
namespace Cimiratkitolto.Model {
    public interface IKuldesBefejezve {
        void KuldesVege(bool bSikeres);
    }
}
