/*
 * Drops and recreates four indexes on the partner tables and the partner import tables, keeping
 * each old name. Each DROP runs before its CREATE because SQLite index names must be unique across
 * the schema.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_18_1_5: MigracioBase
    {
        public Migracio_8_18_1_5(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.18.1.5"; }
        }

        protected override string Migralj()
        {
            //index visszarakása
            execSqliteCommand(true, @"DROP INDEX Partnerek_uc_PartnerNev");
            // This index is unique on Nev, Email, Telefonszam and PartnerKod. A row equal to an
            // existing one in all four columns, compared by each column's collation, is refused.
            execSqliteCommand(true, @"CREATE UNIQUE INDEX Partnerek_uc_PartnerNev ON Partnerek (Nev DESC,Email DESC,Telefonszam DESC,PartnerKod DESC)");

            //index visszarakása
            execSqliteCommand(true, @"DROP INDEX NemzetkoziPartnerek_uc_NemzetkoziPartnerek");
            execSqliteCommand(true, @"CREATE UNIQUE INDEX NemzetkoziPartnerek_uc_NemzetkoziPartnerek ON NemzetkoziPartnerek (Nev DESC,Email DESC,Telefonszam DESC,PartnerKod DESC)");

            //index visszarakása
            execSqliteCommand(true, @"DROP INDEX Partner_import_temp_Partner_temp_idx");
            // The two import-table indexes are not unique, so repeated import rows are still
            // accepted.
            execSqliteCommand(true, @"CREATE INDEX Partner_import_temp_Partner_temp_idx ON Partner_import_temp (PartnerNev DESC,PartnerEmail DESC,PartnerTelefonszam DESC,PartnerPartnerKod DESC)");

            //index visszarakása
            execSqliteCommand(true, @"DROP INDEX NemzetkoziPartner_import_temp_Partner_temp_idx");
            // This index covers PartnerPartnerKod instead of the fax and organisation columns in
            // the index that Migracio_8_16_1_1 built under the same name.
            execSqliteCommand(true, @"CREATE INDEX NemzetkoziPartner_import_temp_Partner_temp_idx ON NemzetkoziPartner_import_temp (PartnerNev DESC,PartnerEmail DESC,PartnerTelefonszam DESC,PartnerPartnerKod DESC)");
            return string.Empty;
        }
    }
}
