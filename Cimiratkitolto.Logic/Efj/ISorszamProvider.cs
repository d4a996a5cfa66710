/*
 * Declares a public contract whose single method returns an integer.
 */
namespace Cimiratkitolto.Logic.Efj
{
    public interface ISorszamProvider
    {
        int GetSorszam();

    }
}
