/*
 * Adds DokumentumTipusok to nemzetkozikuldemenyekdokumentumok as a NOT NULL integer. SQLite allows
 * such a column only with a non-null default, so every existing row gets 1.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_16_1_3: MigracioBase
    {
        public Migracio_8_16_1_3(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.16.1.3"; }
        }

        protected override string Migralj()
        {
            execSqliteCommand(true, @"alter table nemzetkozikuldemenyekdokumentumok add column DokumentumTipusok INTEGER NOT NULL DEFAULT ( 1 )");
            return string.Empty;
        }
    }
}
