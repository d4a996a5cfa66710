/*
 * Declares an internal contract with a read-write file name string.
 */
namespace Cimiratkitolto.Logic.Efj
{
    internal interface IJegyzekXml
    {
        string FajlNev { get; set; }

    }
}
