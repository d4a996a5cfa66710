/*
 * Rebuilds three SQLite tables so that three address columns (street name, street type and house
 * number) become one address column holding at most 64 characters. Each rebuild creates a _temp
 * table with the new layout, copies every row with the three parts joined by single spaces, drops
 * the old table and renames the temp table to the old name. The shipments table is rebuilt
 * together with its two child tables, and both child copies are made before any old table is
 * dropped. Every statement goes through execSqliteCommand with false as its first argument, and
 * Migralj returns an empty string.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_16_1_1: MigracioBase
    {
        public Migracio_8_16_1_1(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        /// <summary>
        /// Version string this step targets, the same digits as in the class name.
        /// </summary>
        public override string CelVerzio
        {
            get { return "8.16.1.1"; }
        }

        /// <summary>
        /// Runs the three rebuilds one after another. Each block ends with its tables back under
        /// their usual names, so later blocks and later migrations can use those names. This method
        /// opens no transaction of its own.
        /// </summary>
        protected override string Migralj()
        {
            //kicsit el lett rontva beolvasáskor a paraméter és baloldali cim név szerzés
            execSqliteCommand(false, @"CREATE TABLE NemzetkoziCimek_temp ( Id INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, Irsz NVARCHAR( 10 ) NOT NULL COLLATE 'NOCASE', Telepules NVARCHAR( 64 ) NOT NULL COLLATE 'NOCASE', Cim NVARCHAR( 64 ) NOT NULL COLLATE 'NOCASE', PartnerId INTEGER NOT NULL, KezbesitesiMod NVARCHAR( 4 ) NOT NULL COLLATE 'NOCASE', Megnevezes NVARCHAR( 100 ) NOT NULL COLLATE 'NOCASE', Megjegyzes NVARCHAR( 50 ) NOT NULL DEFAULT '''' COLLATE 'NOCASE', OrszagKod VARCHAR( 20 ) NOT NULL, FOREIGN KEY ( PartnerId ) REFERENCES NemzetkoziPartnerek ( Id ) )");
            // SQLite index names must be unique across the whole schema. The old index on
            // NemzetkoziCimek therefore has to go before the same name can be given to an index on
            // the temp table.
            execSqliteCommand(false, @"drop index NemzetkoziCimek_uc_NemzetkoziCimek");
            // The unique index is built on the temp table and follows it through the rename below.
            // It includes the joined Cim column, and the columns use NOCASE. So two rows of one
            // partner clash if their joined addresses differ only in letter case and the other
            // listed columns are equal.
            execSqliteCommand(false, @"CREATE UNIQUE INDEX NemzetkoziCimek_uc_NemzetkoziCimek ON NemzetkoziCimek_temp ( PartnerId DESC, Irsz DESC, Telepules DESC, Cim DESC, KezbesitesiMod DESC, Megnevezes DESC, OrszagKod DESC )");
            // Id is copied unchanged, so keys and PartnerId links stay as they were. Cim is
            // KozteruletNev, Jelleg and Hazszam joined by spaces, and substr keeps characters 1 to
            // 64. For example, 'Petőfi', 'utca' and '12' give 'Petőfi utca 12'. With ||, a NULL in
            // any part makes the whole expression NULL.
            execSqliteCommand(false, @"insert into NemzetkoziCimek_temp (Id, Irsz, Telepules, Cim, PartnerId, KezbesitesiMod, Megnevezes, OrszagKod, Megjegyzes ) select Id, Irsz, Telepules, substr(KozteruletNev || ' ' || Jelleg || ' ' || Hazszam,1,64), PartnerId, KezbesitesiMod, Megnevezes, OrszagKod, Megjegyzes from NemzetkoziCimek");
            // The old table is dropped only after its rows have been copied into the temp table.
            execSqliteCommand(false, @"drop table NemzetkoziCimek");
            execSqliteCommand(false, @"alter table NemzetkoziCimek_temp rename to NemzetkoziCimek");

            //kicsit el lett rontva beolvasáskor a paraméter és baloldali cim név szerzés
            execSqliteCommand(false, @"CREATE TABLE nemzetkozikuldemenyek_temp(Id INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, FeladojegyzekId INTEGER, SzallitmanyId INTEGER, CimzettPartnerKod NVARCHAR(64) COLLATE 'NOCASE', CimzettNev NVARCHAR(120) COLLATE 'NOCASE', CimzettIrsz NVARCHAR(10) COLLATE 'NOCASE', CimzettTelepules NVARCHAR(64) COLLATE 'NOCASE', CimzettEmail NVARCHAR(128) COLLATE 'NOCASE', CimzettTelefon NVARCHAR(64) COLLATE 'NOCASE', ugyfeladat1 NVARCHAR(40) COLLATE 'NOCASE', ugyfeladat2 NVARCHAR(40) COLLATE 'NOCASE', Suly NUMERIC, AlapDij NUMERIC, FizDij NUMERIC, Szolgaltatasok TEXT(1073741823) COLLATE 'NOCASE', EnyOsszeg NUMERIC NOT NULL, UvOsszeg NUMERIC NOT NULL, Ragszam INTEGER, Tipus NVARCHAR(10) COLLATE 'NOCASE', DijTipus NVARCHAR(100) COLLATE 'NOCASE', OrzIdo NVARCHAR(100) COLLATE 'NOCASE', EEloj INTEGER NOT NULL DEFAULT '0', EErt INTEGER NOT NULL DEFAULT '0', VezerId INTEGER, IsSzallitmanyKezelt BIT DEFAULT '0', IsFizDijalNoveltUv BIT DEFAULT '0', IsExtra BIT DEFAULT '0', IdoAblak NVARCHAR(50) COLLATE 'NOCASE', KezbHely NVARCHAR(100) COLLATE 'NOCASE', KezbIdo NVARCHAR(100) COLLATE 'NOCASE', IsInverz BIT, Azonosito NVARCHAR(100) COLLATE 'NOCASE', CimadatMegnevezes NVARCHAR(100) COLLATE 'NOCASE', CimiratEmailStatusz INTEGER NOT NULL DEFAULT '0', CimiratNyomtatasiStatusz INTEGER NOT NULL DEFAULT '0', MeretX INTEGER, MeretY INTEGER, MeretZ INTEGER, MeretKategoria NVARCHAR(100) COLLATE 'NOCASE', Alapszolgaltatas NVARCHAR(10) COLLATE 'NOCASE', SzolgValtozat NVARCHAR(10) COLLATE 'NOCASE', Megjegyzes NVARCHAR(150) COLLATE 'NOCASE', CimiratkepFajlPath NVARCHAR(500) COLLATE 'NOCASE', SzallitmanySorszam INTEGER, TertivevenyStatusz INTEGER NOT NULL DEFAULT '0', EUtDij NUMERIC, EUtDijSzazalek NUMERIC, SzallitasiDij NUMERIC, DFixNapiKezb NVARCHAR(20), Hulladek VARCHAR(10), CimzettSzervezet NVARCHAR(120), CimzettOrszag NVARCHAR(50), CimzettCim NVARCHAR(255), CimzettFax NVARCHAR(50), Valutanem NVARCHAR(20), Vamertek NUMERIC, EMSPrintPakk INTEGER, Potlapszam INTEGER, ExportEngedelyszam NVARCHAR(50), FOREIGN KEY(FeladojegyzekId) REFERENCES nemzetkozifeladojegyzekek(Id))");
            // The column lists match on both sides except for CimzettCim. It is built from
            // CimzettKozterulet, CimzettKozteruletJelleg and CimzettHazszam joined by spaces and
            // cut to 64 characters. Although CimzettCim is declared NVARCHAR(255), this copy never
            // puts more than 64 characters into it. Ids are kept, so the KuldemenyId values in the
            // child tables still match their shipments.
            execSqliteCommand(false, @"insert into nemzetkozikuldemenyek_temp ( Id, FeladojegyzekId, SzallitmanyId, CimzettPartnerKod, CimzettNev, CimzettIrsz, CimzettTelepules, CimzettEmail, CimzettTelefon, ugyfeladat1, ugyfeladat2, Suly, AlapDij, FizDij, Szolgaltatasok, EnyOsszeg, UvOsszeg, Ragszam, Tipus, DijTipus, OrzIdo, EEloj, EErt, VezerId, IsSzallitmanyKezelt, IsFizDijalNoveltUv, IsExtra, IdoAblak, KezbHely, KezbIdo, IsInverz, Azonosito, CimadatMegnevezes, CimiratEmailStatusz, CimiratNyomtatasiStatusz, MeretX, MeretY, MeretZ, MeretKategoria, Alapszolgaltatas, SzolgValtozat, Megjegyzes, CimiratkepFajlPath, SzallitmanySorszam, TertivevenyStatusz, EUtDij, EUtDijSzazalek, SzallitasiDij, DFixNapiKezb, Hulladek, CimzettSzervezet, CimzettOrszag, CimzettCim, CimzettFax, Valutanem, Vamertek, EMSPrintPakk, Potlapszam, ExportEngedelyszam ) select Id, FeladojegyzekId, SzallitmanyId, CimzettPartnerKod, CimzettNev, CimzettIrsz, CimzettTelepules, CimzettEmail, CimzettTelefon, ugyfeladat1, ugyfeladat2, Suly, AlapDij, FizDij, Szolgaltatasok, EnyOsszeg, UvOsszeg, Ragszam, Tipus, DijTipus, OrzIdo, EEloj, EErt, VezerId, IsSzallitmanyKezelt, IsFizDijalNoveltUv, IsExtra, IdoAblak, KezbHely, KezbIdo, IsInverz, Azonosito, CimadatMegnevezes, CimiratEmailStatusz, CimiratNyomtatasiStatusz, MeretX, MeretY, MeretZ, MeretKategoria, Alapszolgaltatas, SzolgValtozat, Megjegyzes, CimiratkepFajlPath, SzallitmanySorszam, TertivevenyStatusz, EUtDij, EUtDijSzazalek, SzallitasiDij, DFixNapiKezb, Hulladek, CimzettSzervezet, CimzettOrszag, substr(CimzettKozterulet || ' ' || CimzettKozteruletJelleg || ' ' || CimzettHazszam,1,64), CimzettFax, Valutanem, Vamertek, EMSPrintPakk, Potlapszam, ExportEngedelyszam from nemzetkozikuldemenyek");
            // The child rows are copied into temp tables that point at nemzetkozikuldemenyek_temp,
            // because the old parent table is dropped further down.
            execSqliteCommand(false, @"CREATE TABLE nemzetkozikuldemenyekdokumentumok_temp ( Id INTEGER PRIMARY KEY NOT NULL, KuldemenyId INTEGER REFERENCES nemzetkozikuldemenyek_temp ( Id ), Engedelyszam NVARCHAR( 50 ), Dokumentumnev NVARCHAR( 100 ) )");
            execSqliteCommand(false, @"insert into nemzetkozikuldemenyekdokumentumok_temp ( Id, KuldemenyId, Engedelyszam, Dokumentumnev ) select Id, KuldemenyId, Engedelyszam, Dokumentumnev from nemzetkozikuldemenyekdokumentumok");
            // Here KuldemenyId has only a REFERENCES clause and no declared type. Ids are copied
            // unchanged, as in the documents table.
            execSqliteCommand(false, @"CREATE TABLE nemzetkozikuldemenyekvamdatok_temp ( Id INTEGER PRIMARY KEY NOT NULL, KuldemenyId REFERENCES nemzetkozikuldemenyek_temp ( Id ), AruMennyiseg NUMERIC, AruMennyisegEgysege NVARCHAR( 20 ), AruMegnevezes NVARCHAR( 100 ), AruErtek NUMERIC, VamTarifakod NVARCHAR( 50 ), SzarmazasiOrszag NVARCHAR( 50 ), NettoTomegMennyisegiEgyseg NUMERIC)");
            execSqliteCommand(false, @"insert into nemzetkozikuldemenyekvamdatok_temp ( Id, KuldemenyId, AruMennyiseg, AruMennyisegEgysege, AruMegnevezes, AruErtek, VamTarifakod, SzarmazasiOrszag, NettoTomegMennyisegiEgyseg ) select Id, KuldemenyId, AruMennyiseg, AruMennyisegEgysege, AruMegnevezes, AruErtek, VamTarifakod, SzarmazasiOrszag, NettoTomegMennyisegiEgyseg from nemzetkozikuldemenyekvamdatok");
            // The old tables are dropped children first and parent last, and only after all three
            // copies exist.
            execSqliteCommand(false, @"drop table nemzetkozikuldemenyekdokumentumok");
            execSqliteCommand(false, @"drop table nemzetkozikuldemenyekvamdatok");
            execSqliteCommand(false, @"drop table nemzetkozikuldemenyek");
            // The renames give back the three original names, parent first and then the two child
            // tables.
            execSqliteCommand(false, @"alter table nemzetkozikuldemenyek_temp rename to nemzetkozikuldemenyek");
            execSqliteCommand(false, @"alter table nemzetkozikuldemenyekvamdatok_temp rename to nemzetkozikuldemenyekvamdatok");
            execSqliteCommand(false, @"alter table nemzetkozikuldemenyekdokumentumok_temp rename to nemzetkozikuldemenyekdokumentumok");

            //kicsit el lett rontva beolvasáskor a paraméter és baloldali cim név szerzés
            execSqliteCommand(false, @"CREATE TABLE NemzetkoziPartner_import_temp_temp ( PartnerNev NVARCHAR( 120 ) NOT NULL COLLATE 'NOCASE', PartnerEmail NVARCHAR( 150 ) COLLATE 'NOCASE', PartnerTelefonszam NVARCHAR( 100 ) COLLATE 'NOCASE', PartnerUgyfeladat1 NVARCHAR( 100 ) COLLATE 'NOCASE', PartnerUgyfeladat2 NVARCHAR( 100 ) COLLATE 'NOCASE', PartnerPartnerKod NVARCHAR( 100 ) COLLATE 'NOCASE', Irsz NVARCHAR( 10 ) COLLATE 'NOCASE', Telepules NVARCHAR( 64 ) COLLATE 'NOCASE', Cim NVARCHAR( 64 ) COLLATE 'NOCASE', PartnerId INTEGER, KezbesitesiMod NVARCHAR( 4 ) COLLATE 'NOCASE', Megnevezes NVARCHAR( 100 ) COLLATE 'NOCASE', Megjegyzes NVARCHAR( 50 ) COLLATE 'NOCASE', PartnerFax NVARCHAR( 100 ) COLLATE 'NOCASE', PartnerSzervezetNev NVARCHAR( 120 ) COLLATE 'NOCASE', OrszagKod NVARCHAR( 20 ) COLLATE 'NOCASE')");
            // As with the NemzetkoziCimek index, this name must be free before it is reused on the
            // temp table.
            execSqliteCommand(false, @"drop index NemzetkoziPartner_import_temp_Partner_temp_idx");
            // This index is not unique, so the import table still accepts repeated partner rows.
            // It covers the name, e-mail, phone, fax and organisation columns.
            execSqliteCommand(false, @"CREATE INDEX NemzetkoziPartner_import_temp_Partner_temp_idx ON NemzetkoziPartner_import_temp_temp ( PartnerNev DESC, PartnerEmail DESC, PartnerTelefonszam DESC, PartnerFax DESC, PartnerSzervezetNev DESC )");
            // This table has no Id column, so none is copied. Cim is joined from KozteruletNev,
            // Jelleg and Hazszam and cut to 64 characters. Cim is nullable here, so a NULL part
            // leaves Cim NULL.
            execSqliteCommand(false, @"insert into NemzetkoziPartner_import_temp_temp ( PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerUgyfeladat1, PartnerUgyfeladat2, PartnerPartnerKod, Irsz, Telepules, Cim, PartnerId, KezbesitesiMod, Megnevezes, Megjegyzes, PartnerFax, PartnerSzervezetNev, OrszagKod ) select PartnerNev, PartnerEmail, PartnerTelefonszam, PartnerUgyfeladat1, PartnerUgyfeladat2, PartnerPartnerKod, Irsz, Telepules, substr(KozteruletNev || ' ' || Jelleg || ' ' || Hazszam,1,64), PartnerId, KezbesitesiMod, Megnevezes, Megjegyzes, PartnerFax, PartnerSzervezetNev, OrszagKod from NemzetkoziPartner_import_temp");
            execSqliteCommand(false, @"drop table NemzetkoziPartner_import_temp");
            execSqliteCommand(false, @"alter table NemzetkoziPartner_import_temp_temp rename to NemzetkoziPartner_import_temp");

            return string.Empty;
        }
    }
}
