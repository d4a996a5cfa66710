namespace Cimiratkitolto.DataRepository.Migracio
{
    internal interface IMigracio
    {
        /// <summary>
        /// A verzió szám, amely ehhez a migrációhoz tartozik. 
        /// </summary>
        string CelVerzio { get; }

        /// <summary>
        /// testOnly requests a dry run. The returned string carries the result message.
        /// </summary>
        string MigraldMagadRa(string erreAVerziora, bool testOnly);
    }
}
