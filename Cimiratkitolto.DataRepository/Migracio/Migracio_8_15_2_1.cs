using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    /// <summary>
    /// V8.15.2.1 bugfix
    /// </summary>
    internal class Migracio_8_15_2_1 : MigracioBase
    {
        public Migracio_8_15_2_1(string localDbFilePath) : base(localDbFilePath)
        {
        }

        public override string CelVerzio
        {
            get
            {
                return "8.15.2.1";
            }
        }


        protected override string Migralj()
        {
            // The not-like condition skips rows that already hold the token, so a second run does
            // not append it twice.
            execSqliteCommand(true, @"update beallitasok set ertek = ertek || '#K_HUL;0' " +
                " where kulcs = 'ALAPBEALL_KULONSZOLGALTATASOK'" +
                "        and ertek not like '%#K_HUL;0%'");

            // The column is checked first so that running this again does not fail on a duplicate
            // ALTER TABLE.
            if (!OszlopLetezik("kuldemenyek", "Hulladek"))
            {
                execSqliteCommand(true, @"alter table kuldemenyek add column [Hulladek] varchar(10)");
            }

            return string.Empty;
        }
    }
}
