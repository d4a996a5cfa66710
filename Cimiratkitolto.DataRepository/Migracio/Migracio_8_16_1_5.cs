/*
 * Adds four columns to the international shipments table and rebuilds its documents table with a
 * new layout. The text columns are NOT NULL with '' as default, and the integer ones default to 0,
 * so existing rows are filled without a separate update. The documents table is swapped in the
 * usual way: create a _temp table, copy the rows, drop the old table, rename the new one. Every
 * statement passes true as the first argument.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_16_1_5: MigracioBase
    {
        public Migracio_8_16_1_5(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.16.1.5"; }
        }

        protected override string Migralj()
        {
            //elvileg multikor telepitesre is jon kezbesithetetlen
            execSqliteCommand(true, @"alter table NemzetkoziKuldemenyek add column KuldemenyKategoriaMagyarazat NVARCHAR( 45 ) NOT NULL DEFAULT ( '' ) COLLATE NOCASE");

            execSqliteCommand(true, @"alter table Nemzetkozikuldemenyek add column KezbesithetetlensegRendelkezes INTEGER DEFAULT ( 0 )");
            execSqliteCommand(true, @"alter table NemzetkoziKuldemenyek add column KezbesithetetlensegRendelkezesParameter NVARCHAR( 45 ) NOT NULL DEFAULT ( '' ) COLLATE NOCASE");
            execSqliteCommand(true, @"alter table Nemzetkozikuldemenyek add column KezbesithetetlensegRendelkezesSzallitasiMod INTEGER DEFAULT ( 0 )");

            //manifesztációhoz
            execSqliteCommand(true, @"CREATE TABLE nemzetkozikuldemenyekdokumentumok_temp ( Id INTEGER PRIMARY KEY NOT NULL, KuldemenyId INTEGER REFERENCES nemzetkozikuldemenyek ( Id ), DokumentumAzonositoSzam NVARCHAR( 32 ), DokumentumTipus INTEGER, NyomtatvanySzam NVARCHAR( 2 ) )");
            // Only Id and KuldemenyId carry over, and the new columns start as '', 0 and ''. The
            // old document columns are not copied, so their values are gone once the old table is
            // dropped below.
            execSqliteCommand(true, @"insert into nemzetkozikuldemenyekdokumentumok_temp (Id, KuldemenyId, DokumentumAzonositoSzam, DokumentumTipus, NyomtatvanySzam ) select Id, KuldemenyId, '', 0, '' from nemzetkozikuldemenyekdokumentumok");
            execSqliteCommand(true, @"drop table nemzetkozikuldemenyekdokumentumok");
            execSqliteCommand(true, @"alter table nemzetkozikuldemenyekdokumentumok_temp rename to nemzetkozikuldemenyekdokumentumok");

            return string.Empty;
        }
    }
}
