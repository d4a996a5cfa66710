/*
 * Adds IsCsereInverz to kuldemenyek only when OszlopLetezik reports it missing, so a second run
 * changes nothing.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_17_1_1: MigracioBase
    {
        public Migracio_8_17_1_1(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.17.1.1"; }
        }

        protected override string Migralj()
        {
            if (!OszlopLetezik("kuldemenyek", "IsCsereInverz"))
            {
                execSqliteCommand(true, @"alter table kuldemenyek add column [IsCsereInverz] bit");
                // The column is added without a default, so existing rows would hold NULL until
                // this update sets every row to 0.
                execSqliteCommand(true, @"update kuldemenyek set IsCsereInverz=0");
            }
            return string.Empty;
        }
    }
}
