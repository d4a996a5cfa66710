/*
 * Adds the integer column KuldemenyKategoria to nemzetkozikuldemenyek, and existing rows get the
 * default 0. The call passes true as its first argument, unlike the rebuild in Migracio_8_16_1_1.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_16_1_2: MigracioBase
    {
        public Migracio_8_16_1_2(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.16.1.2"; }
        }

        protected override string Migralj()
        {
            execSqliteCommand(true, @"alter table nemzetkozikuldemenyek add column KuldemenyKategoria INTEGER DEFAULT ( 0 )");
            return string.Empty;
        }
    }
}
