/*
 * Adds the SzallitasiDij, EUtDij and EUtDijSzazalek columns to kuldemenyek when the local table
 * lacks them, running each statement on the archive database as well. It fills the new columns
 * with 0 on existing rows.
 */
using Cimiratkitolto.DataRepository.Common;
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    //adatbázis migrálás 7.14.1.1-es verzióra
    class Migracio_7_14_1_1 : MigracioBase
    {
        public Migracio_7_14_1_1(string localDbFilePath)
            : base(localDbFilePath)
        {

        }

        public override string CelVerzio
        {
            get { return "7.14.1.1"; }
        }

        protected override string Migralj()
        {
            //Ha létezik a SzállItasDij akkor nem csinálunk semmit
            if (!OszlopLetezik("kuldemenyek", "SzallitasiDij"))
            {
                // The existence check looks only at the local database, so the archive is altered
                // only when the local table also lacked the column.
                execSqliteCommand(true, "alter table kuldemenyek add column [SzallitasiDij] numeric");
                // Runs after the alter so that the new column, null on existing rows, holds 0.
                execSqliteCommand(true, "update kuldemenyek set SzallitasiDij=0");
            }
            if (!OszlopLetezik("kuldemenyek", "EUtDij"))
            {
                execSqliteCommand(true, "alter table kuldemenyek add column [EUtDij] numeric");
            }
            if (!OszlopLetezik("kuldemenyek", "EUtDijSzazalek"))
            {
                execSqliteCommand(true, "alter table kuldemenyek add column [EUtDijSzazalek] int");
                execSqliteCommand(true, "update kuldemenyek set EUtDij=0");
                execSqliteCommand(true, "update kuldemenyek set EUtDijSzazalek=0");
            }

            return string.Empty;
        }
    }
}
