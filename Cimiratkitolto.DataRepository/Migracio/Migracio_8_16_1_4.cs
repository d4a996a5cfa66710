/*
 * Adds Fax and SzervezetNev text columns to Partnerek. Both are NOT NULL with an empty-string
 * default, so existing partners get '' rather than NULL. Both compare without regard to letter
 * case through COLLATE NOCASE.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_16_1_4: MigracioBase
    {
        public Migracio_8_16_1_4(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.16.1.4"; }
        }

        protected override string Migralj()
        {
            execSqliteCommand(true, @"alter table Partnerek add column Fax NVARCHAR( 100 ) NOT NULL DEFAULT ( '' ) COLLATE NOCASE");
            execSqliteCommand(true, @"alter table Partnerek add column SzervezetNev NVARCHAR( 120 ) NOT NULL DEFAULT ( '' ) COLLATE NOCASE");
            return string.Empty;
        }
    }
}
