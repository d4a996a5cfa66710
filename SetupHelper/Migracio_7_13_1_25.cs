namespace SetupHelper
{
    internal class Migracio_7_13_1_25 : Migracio
    {
        public Migracio_7_13_1_25(string globalDbFilePath) : base(globalDbFilePath)
        {
        }

        public override string CelVerzio => "7.13.1.25";

        protected override string Migralj()
        {
            // In LIKE, _ matches any one character, so 'A_176%' also matches ids such as AX176 as
            // well as A_176.
            base.execSqliteCommand("update sclsSzolgaltatas set sAlapKSzolgok = 'K_ORZ,K_IDO' where sSzolgId like 'A_176%'");
            return "";
        }
    }
}
