/*
 * Adds two nullable columns to kuldemenyek: KezelesiMod, an integer, and KulonDij, a numeric. Each
 * is added only when OszlopLetezik reports it missing, so existing rows start with NULL and a
 * rerun changes nothing.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_19_4_1: MigracioBase
    {
        public Migracio_8_19_4_1(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.19.4.1"; }
        }

        protected override string Migralj()
        {
            if (!(OszlopLetezik("kuldemenyek", "KezelesiMod")))
            {
                execSqliteCommand(false, "alter table kuldemenyek add column KezelesiMod integer default null");
            }

            if (!(OszlopLetezik("kuldemenyek", "KulonDij")))
            {
                // SQLite reads numeric(53,0) as NUMERIC affinity and does not enforce the stated
                // precision.
                execSqliteCommand(false, "alter table kuldemenyek add column KulonDij numeric(53,0) default null");
            }

            return string.Empty;
        }
    }
}
