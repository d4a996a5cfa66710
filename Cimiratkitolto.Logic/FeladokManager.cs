/*
 * Defines FeladokManager, which has only a parameterless constructor and no members.
 */
namespace Cimiratkitolto.Logic
{
    public class FeladokManager
    {
        public FeladokManager()
        {
        }
    }
}
