/*
 * Adds Sorszam to kuldemenyek when OszlopLetezik says it is missing. Because the column is NOT
 * NULL it needs the default 0, which every existing row receives, and a rerun adds nothing.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_18_3_1: MigracioBase
    {
        public Migracio_8_18_3_1(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.18.3.1"; }
        }

        protected override string Migralj()
        {
            if (!OszlopLetezik("kuldemenyek", "Sorszam"))
            {
                execSqliteCommand(true, @"alter table kuldemenyek add column Sorszam integer default 0 not null");
            }
            return string.Empty;
        }
    }
}
