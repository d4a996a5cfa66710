namespace Cimiratkitolto.Logic.HelperObjects
{
    /// <summary>
    /// Names for the results of clsNemzetkoziJegyzek.KuldemenyImport as NemzetkoziKuldemenyImport
    /// reads them: 0 imported, 1 not imported because a condition failed, 2 imported after the
    /// item's data was corrected automatically.
    /// </summary>
    public static class NemzetkoziJegyzek
    {
        public enum KuldemenyModositasKimenet : long
        {
            Minden_OK = 0,
            Nem_Telnesek_a_Legyartasi_Kriteriumok = 1,
            Kuldemeny_Nem_Volt_Topban = 2
        }
    }
}
