/*
 * Base type whose virtual IsValid reports true unless a subclass overrides it.
 */
namespace Cimiratkitolto.Model
{
    public class BeallitasBase
    {
        public virtual bool IsValid()
        {
            return true;
        }
    }
}
