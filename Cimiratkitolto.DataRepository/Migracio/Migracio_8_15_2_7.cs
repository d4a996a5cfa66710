/*
 * Brings the archive database's kuldemenyek and feladojegyzekek tables up to the columns that
 * earlier migrations added locally, plus Hulladek, and touches only the archive. A column is added
 * only when the check positively finds it missing; an unreachable archive or a failing check skips
 * that step. The archive commands never throw, so Migralj always returns an empty string and the
 * migration is recorded as successful.
 */
using Cimiratkitolto.DataRepository.Common;
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    //adatbázis migrálás 8.15.2.7-es verzióra
    class Migracio_8_15_2_7 : MigracioBase
    {
        public Migracio_8_15_2_7(string localDbFilePath)
            : base(localDbFilePath)
        {

        }

        public override string CelVerzio
        {
            get { return "8.15.2.7"; }
        }

        protected override string Migralj()
        {
            // One flag serves every check. OszlopLetezikArchivban clears it on each call, so a
            // failure affects only its own step.
            bool failed = false;

            // && evaluates left to right, so the call has set failed before !failed is tested.
            if (!OszlopLetezikArchivban("kuldemenyek", "SzallitasiDij", ref failed) && !failed)
            {
                execSqliteCommandArchivban("alter table kuldemenyek add column [SzallitasiDij] numeric");
                execSqliteCommandArchivban("update kuldemenyek set SzallitasiDij=0");
            }

            if (!OszlopLetezikArchivban("kuldemenyek", "EUtDij", ref failed) && !failed)
            {
                execSqliteCommandArchivban("alter table kuldemenyek add column [EUtDij] numeric");
            }
            if (!OszlopLetezikArchivban("kuldemenyek", "EUtDijSzazalek", ref failed) && !failed)
            {
                execSqliteCommandArchivban("alter table kuldemenyek add column [EUtDijSzazalek] int");
                execSqliteCommandArchivban("update kuldemenyek set EUtDij=0");
                execSqliteCommandArchivban("update kuldemenyek set EUtDijSzazalek=0");
            }

            if (!OszlopLetezikArchivban("kuldemenyek", "DFixNapiKezb", ref failed) && !failed)
            {
                execSqliteCommandArchivban("alter table kuldemenyek add column [DFixNapiKezb] nvarchar(20)");
            }
            if (!OszlopLetezikArchivban("feladojegyzekek", "Dijszamitas", ref failed) && !failed)
            {
                execSqliteCommandArchivban("alter table feladojegyzekek add column [Dijszamitas] nvarchar(10)");
            }

            if (!OszlopLetezikArchivban("kuldemenyek", "Hulladek", ref failed) && !failed)
            {
                execSqliteCommandArchivban("alter table kuldemenyek add column [Hulladek] varchar(10)");
            }
            return string.Empty;
        }
    }
}
