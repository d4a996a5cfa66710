/*
 * Declares an internal interface with one read-only string property and one string-to-string
 * method.
 */
namespace SetupHelper
{
    interface IMigracio
    {
        string CelVerzio { get; }

        string MigraldMagadRa(string erreAVerziora);
    }
}
