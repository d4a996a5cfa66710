/*
 * Adds DFixNapiKezb to kuldemenyek, Dijszamitas to feladojegyzekek and Utolso to Ragszamok where
 * they are missing, in both the local and the archive database. It then moves the last used number
 * from the UTOLSO_RAGSZAM setting into the Utolso column of each range and removes the setting.
 */
using System.Data.SQLite;
using Cimiratkitolto.DataRepository.Common;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_14_1_3 : MigracioBase
    {
        public Migracio_8_14_1_3(string localDbFilePath)
            : base(localDbFilePath)
        {

        }

        public override string CelVerzio
        {
            get { return "8.14.1.3"; }
        }

        protected override string Migralj()
        {
            if (!OszlopLetezik("kuldemenyek", "DFixNapiKezb"))
            {
                execSqliteCommand(true, "alter table kuldemenyek add column [DFixNapiKezb] nvarchar(20)");
            }
            if (!OszlopLetezik("feladojegyzekek", "Dijszamitas"))
            {
                execSqliteCommand(true, "alter table feladojegyzekek add column [Dijszamitas] nvarchar(10)");
            }

            if (!OszlopLetezik("Ragszamok", "Utolso"))
            {
                execSqliteCommand(true, "alter table Ragszamok add column [Utolso] integer Default(0)");
                // For example, with UTOLSO_RAGSZAM at 1500, the range 1000–1200 lies wholly below
                // it and gets Utolso 1200.
                execSqliteCommand(true, "update Ragszamok set Utolso=Zaro where Zaro < (select ertek from beallitasok where kulcs='UTOLSO_RAGSZAM')");
                // With 1500, the range 1400–1600 contains it and gets Utolso 1500; a range
                // starting above 1500 is left untouched by both updates.
                execSqliteCommand(true, "update Ragszamok set Utolso=(select ertek from beallitasok where kulcs='UTOLSO_RAGSZAM') where (select ertek from beallitasok where kulcs='UTOLSO_RAGSZAM') between kezdo AND zaro");
                // Rows whose Utolso is still NULL get one less than their start, e.g. Kezdo 2000
                // gives 1999.
                execSqliteCommand(true, "update Ragszamok set Utolso=Kezdo-1 where Utolso is NULL");
                // Deleted last, because the updates above read it.
                execSqliteCommand(true, "delete from beallitasok where kulcs='UTOLSO_RAGSZAM'");
            }

            return "";
        }
    }
}
