/*
 * Adds UtanvetelValutanem to NemzetkoziKuldemenyek as a NOT NULL, case-insensitive text column
 * declared NVARCHAR(3), a length SQLite does not enforce. Existing rows get ''.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_16_3_2: MigracioBase
    {
        public Migracio_8_16_3_2(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.16.3.2"; }
        }

        protected override string Migralj()
        {
            execSqliteCommand(true, @"alter table NemzetkoziKuldemenyek add column UtanvetelValutanem NVARCHAR( 3 ) NOT NULL DEFAULT ( '' ) COLLATE NOCASE");
            return string.Empty;
        }
    }
}
