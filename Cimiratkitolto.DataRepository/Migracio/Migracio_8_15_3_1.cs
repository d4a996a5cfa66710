/*
 * Creates the Nemzetkozi tables and their indexes in the local database only, since every call
 * passes archivbanIs false, and adds a Kategoria column to Ragszamok. The statements run in order,
 * each on its own connection, with no existence check. An exception from any of them ends Migralj
 * and leaves the tables already created in place. MigracioBase then records the attempt as failed
 * with that message.
 */
using Cimiratkitolto.DataRepository.Common;
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    //adatbázis migrálás 8.15.3.1-es verzióra
    class Migracio_8_15_3_1 : MigracioBase
    {
        public Migracio_8_15_3_1(string localDbFilePath)
            : base(localDbFilePath)
        {

        }

        public override string CelVerzio
        {
            get { return "8.15.3.1"; }
        }
        /// <summary>
        /// Foreign keys that name tables created later, such as NemzetkoziCimek referring to
        /// NemzetkoziPartnerek, are accepted, because SQLite resolves a parent table only when it
        /// checks the constraint on data changes, not at CREATE TABLE. Declared lengths such as
        /// nvarchar(4) are not enforced by SQLite. DEFAULT '0' on integer or bit columns is stored
        /// as the number 0 through column affinity. The Kategoria column added below reads 1 on
        /// existing Ragszamok rows.
        /// </summary>
        protected override string Migralj()
        {
            //NemzetkoziCimek tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [NemzetkoziCimek] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [Irsz] NVARCHAR (10) NOT NULL COLLATE 'NOCASE', [Telepules] NVARCHAR (64) NOT NULL COLLATE 'NOCASE', [KozteruletNev] NVARCHAR (80) NOT NULL COLLATE 'NOCASE', [Jelleg] NVARCHAR (80) NOT NULL COLLATE 'NOCASE', [Hazszam] NVARCHAR (30) NOT NULL COLLATE 'NOCASE', [PartnerId] INTEGER NOT NULL, [KezbesitesiMod] NVARCHAR (4) NOT NULL COLLATE 'NOCASE', [Megnevezes] NVARCHAR (100) NOT NULL COLLATE 'NOCASE', [Megjegyzes] NVARCHAR (50) NOT NULL DEFAULT '''' COLLATE 'NOCASE', [OrszagKod] VARCHAR (20) NOT NULL, FOREIGN KEY ([PartnerId]) REFERENCES [NemzetkoziPartnerek] ([Id]))");
            // Under the NOCASE collation, two addresses that differ only in ASCII letter case
            // count as duplicates, so the second insert fails. OrszagKod has no NOCASE, so "AB"
            // and "ab" differ there. DESC affects only index order, not uniqueness.
            execSqliteCommand(false, @"CREATE UNIQUE INDEX [NemzetkoziCimek_uc_NemzetkoziCimek] ON [NemzetkoziCimek] ( [PartnerId] DESC , [Irsz] DESC , [Telepules] DESC , [KozteruletNev] DESC , [Jelleg] DESC , [Hazszam] DESC , [KezbesitesiMod] DESC , [Megnevezes] DESC , [OrszagKod] DESC )");

            //NemzetkoziFelvevohelyMegallapodas tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [NemzetkoziFelvevohelyMegallapodas] ([MegallapodasId] integer NOT NULL, [FelvevohelyId] integer NOT NULL, PRIMARY KEY ([MegallapodasId], [FelvevohelyId]), FOREIGN KEY ([FelvevohelyId]) REFERENCES [NemzetkoziFelvevohelyek] ([id]), FOREIGN KEY ([MegallapodasId]) REFERENCES [NemzetkoziMegallapodasok] ([Id]))");

            //NemzetkoziFelvevohelyek tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [NemzetkoziFelvevohelyek] ([id] integer PRIMARY KEY AUTOINCREMENT NOT NULL, [Nev] nvarchar (100) COLLATE 'NOCASE', [Irsz] nvarchar (4) COLLATE 'NOCASE')");

            //NemzetkoziMegallapodasok tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [NemzetkoziMegallapodasok] ([Id] integer PRIMARY KEY AUTOINCREMENT NOT NULL, [Azonosito] nvarchar (128) COLLATE 'NOCASE', [IsExtra] bit, [IsBarholFelveheto] bit, [IsPostaszolgalati] bit DEFAULT '0', [TorzsId] integer NOT NULL DEFAULT '0', FOREIGN KEY ([TorzsId]) REFERENCES [TorzsadatVerziok] ([Id]))");

            //NemzetkoziPartner_import_temp tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [NemzetkoziPartner_import_temp] ([PartnerNev] NVARCHAR (120) NOT NULL COLLATE 'NOCASE', [PartnerEmail] NVARCHAR (150) COLLATE 'NOCASE', [PartnerTelefonszam] NVARCHAR (100) COLLATE 'NOCASE', [PartnerUgyfeladat1] NVARCHAR (100) COLLATE 'NOCASE', [PartnerUgyfeladat2] NVARCHAR (100) COLLATE 'NOCASE', [PartnerPartnerKod] NVARCHAR (100) COLLATE 'NOCASE', [Irsz] NVARCHAR (10) COLLATE 'NOCASE', [Telepules] NVARCHAR (64) COLLATE 'NOCASE', [KozteruletNev] NVARCHAR (80) COLLATE 'NOCASE', [Jelleg] NVARCHAR (80) COLLATE 'NOCASE', [Hazszam] NVARCHAR (30) COLLATE 'NOCASE', [PartnerId] INTEGER, [KezbesitesiMod] NVARCHAR (4) COLLATE 'NOCASE', [Megnevezes] NVARCHAR (100) COLLATE 'NOCASE', [Megjegyzes] NVARCHAR (50) COLLATE 'NOCASE', [PartnerFax] NVARCHAR (100) COLLATE 'NOCASE', [PartnerSzervezetNev] NVARCHAR (120) COLLATE 'NOCASE', [OrszagKod] NVARCHAR (20) COLLATE 'NOCASE')");
            // Not unique, so the import table accepts repeated partner rows. Most of its columns
            // are nullable, unlike those of NemzetkoziPartnerek.
            execSqliteCommand(false, @"CREATE INDEX [NemzetkoziPartner_import_temp_Partner_temp_idx] ON [NemzetkoziPartner_import_temp] ( [PartnerNev] DESC , [PartnerEmail] DESC , [PartnerTelefonszam] DESC , [PartnerFax] DESC , [PartnerSzervezetNev] DESC )");

            //NemzetkoziPartnerek tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [NemzetkoziPartnerek] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [Nev] NVARCHAR (120) NOT NULL COLLATE 'NOCASE', [Email] NVARCHAR (150) NOT NULL COLLATE 'NOCASE', [Telefonszam] NVARCHAR (100) NOT NULL COLLATE 'NOCASE', [Ugyfeladat1] NVARCHAR (100) NOT NULL COLLATE 'NOCASE', [Ugyfeladat2] NVARCHAR (100) NOT NULL COLLATE 'NOCASE', [PartnerKod] NVARCHAR (100) NOT NULL COLLATE 'NOCASE', [SzervezetNev] NVARCHAR (120) NOT NULL COLLATE 'NOCASE', [Fax] NVARCHAR (100) NOT NULL COLLATE 'NOCASE')");
            // Uniqueness covers only these five columns, compared case-insensitively. Two partners
            // equal in them but differing in PartnerKod or Ugyfeladat1 still collide. All five are
            // NOT NULL, so a missing value must be stored as a string rather than NULL.
            execSqliteCommand(false, @"CREATE UNIQUE INDEX NemzetkoziPartnerek_uc_NemzetkoziPartnerek ON [NemzetkoziPartnerek] ( Nev DESC , SzervezetNev DESC , Email DESC , Telefonszam DESC , Fax DESC )");

            //NemzetkoziSzallitmanyok tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [NemzetkoziSzallitmanyok] ([Id] integer PRIMARY KEY AUTOINCREMENT NOT NULL, [FeladojegyzekId] integer NOT NULL, [SzallitmanySorszam] integer, [KozteruletNev] nvarchar (80) COLLATE 'NOCASE', [Jelleg] nvarchar (80) COLLATE 'NOCASE', [Hazszam] nvarchar (30) COLLATE 'NOCASE', [Telepules] nvarchar (150) COLLATE 'NOCASE', [Iranyitoszam] nvarchar (150) COLLATE 'NOCASE', [KezbHely] nvarchar (5) COLLATE 'NOCASE', [CimadatMegnevezes] nvarchar (150) COLLATE 'NOCASE', [nev] nvarchar (150) COLLATE 'NOCASE')");

            //Ragszamok tábla bővítése egy új Kategoria oszloppal
            execSqliteCommand(false, "ALTER TABLE Ragszamok ADD COLUMN Kategoria INTEGER DEFAULT(1)");

            //nemzetkozifeladojegyzekek tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [nemzetkozifeladojegyzekek] ([Id] integer PRIMARY KEY AUTOINCREMENT NOT NULL, [MegallapodasId] integer, [Nyitas] datetime, [Allapot] integer, [Zaras] datetime, [EfjStatus] integer, [Nev] nvarchar (128) COLLATE 'NOCASE', [Feladas] datetime, [UvKezMod] nvarchar (100) COLLATE 'NOCASE', [FelvevoHelyMegnevezes] nvarchar (100) COLLATE 'NOCASE', [FelvevoHelyIrsz] nvarchar (4) COLLATE 'NOCASE', [Szamlaszam] nvarchar (100) COLLATE 'NOCASE', [FeladoIranyitoszam] nvarchar (10) COLLATE 'NOCASE', [FeladoTelepules] nvarchar (64) COLLATE 'NOCASE', [FeladoKozteruletNev] nvarchar (80) COLLATE 'NOCASE', [FeladoJelleg] nvarchar (100) COLLATE 'NOCASE', [FeladoHazszam] nvarchar (30) COLLATE 'NOCASE', [FeladoTelefonszam] nvarchar (100) COLLATE 'NOCASE', [FeladoEmail] nvarchar (100) COLLATE 'NOCASE', [FeladoNev] nvarchar (120) COLLATE 'NOCASE', [IsLehivasos] bit, [UtolsoEfjGeneralas] datetime, [KuldemenyekSzama] integer NOT NULL DEFAULT '0', [InverzKuldemenyekSzama] integer NOT NULL DEFAULT '0', [Dijszamitas] nvarchar (10), [FeladoFax] nvarchar (100) COLLATE 'NOCASE', [FeladoCegMegnevezes] nvarchar (120) COLLATE 'NOCASE')");

            //nemzetkozikuldemenyek tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [nemzetkozikuldemenyek] ([Id] integer PRIMARY KEY AUTOINCREMENT NOT NULL, [FeladojegyzekId] integer, [SzallitmanyId] integer, [CimzettPartnerKod] nvarchar (64) COLLATE 'NOCASE', [CimzettNev] nvarchar (120) COLLATE 'NOCASE', [CimzettIrsz] nvarchar (10) COLLATE 'NOCASE', [CimzettTelepules] nvarchar (64) COLLATE 'NOCASE', [CimzettKozterulet] nvarchar (80) COLLATE 'NOCASE', [CimzettKozteruletJelleg] nvarchar (80) COLLATE 'NOCASE', [CimzettHazszam] nvarchar (30) COLLATE 'NOCASE', [CimzettEmail] nvarchar (128) COLLATE 'NOCASE', [CimzettTelefon] nvarchar (64) COLLATE 'NOCASE', [ugyfeladat1] nvarchar (40) COLLATE 'NOCASE', [ugyfeladat2] nvarchar (40) COLLATE 'NOCASE', [Suly] numeric, [AlapDij] numeric, [FizDij] numeric, [Szolgaltatasok] text (1073741823) COLLATE 'NOCASE', [EnyOsszeg] numeric NOT NULL, [UvOsszeg] numeric NOT NULL, [Ragszam] integer, [Tipus] nvarchar (10) COLLATE 'NOCASE', [DijTipus] nvarchar (100) COLLATE 'NOCASE', [OrzIdo] nvarchar (100) COLLATE 'NOCASE', [EEloj] integer NOT NULL DEFAULT '0', [EErt] integer NOT NULL DEFAULT '0', [VezerId] integer, [IsSzallitmanyKezelt] bit DEFAULT '0', [IsFizDijalNoveltUv] bit DEFAULT '0', [IsExtra] bit DEFAULT '0', [IdoAblak] nvarchar (50) COLLATE 'NOCASE', [KezbHely] nvarchar (100) COLLATE 'NOCASE', [KezbIdo] nvarchar (100) COLLATE 'NOCASE', [IsInverz] bit, [Azonosito] nvarchar (100) COLLATE 'NOCASE', [CimadatMegnevezes] nvarchar (100) COLLATE 'NOCASE', [CimiratEmailStatusz] integer NOT NULL DEFAULT '0', [CimiratNyomtatasiStatusz] integer NOT NULL DEFAULT '0', [MeretX] integer, [MeretY] integer, [MeretZ] integer, [MeretKategoria] nvarchar (100) COLLATE 'NOCASE', [Alapszolgaltatas] nvarchar (10) COLLATE 'NOCASE', [SzolgValtozat] nvarchar (10) COLLATE 'NOCASE', [Megjegyzes] nvarchar (150) COLLATE 'NOCASE', [CimiratkepFajlPath] nvarchar (500) COLLATE 'NOCASE', [SzallitmanySorszam] integer, [TertivevenyStatusz] integer NOT NULL DEFAULT '0', [EUtDij] NUMERIC, [EUtDijSzazalek] NUMERIC, [SzallitasiDij] numeric, [DFixNapiKezb] nvarchar (20), [Hulladek] VARCHAR (10), [CimzettSzervezet] NVARCHAR (120), [CimzettOrszag] NVARCHAR (50), [CimzettCim] NVARCHAR (255), [CimzettFax] NVARCHAR (50), [Valutanem] NVARCHAR (20), [Vamertek] NUMERIC, [EMSPrintPakk] INTEGER, [Potlapszam] INTEGER, [ExportEngedelyszam] NVARCHAR (50), FOREIGN KEY ([FeladojegyzekId]) REFERENCES [nemzetkozifeladojegyzekek] ([Id]))");

            //nemzetkozikuldemenyekdokumentumok tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [nemzetkozikuldemenyekdokumentumok] ([Id] INTEGER PRIMARY KEY NOT NULL, [KuldemenyId] INTEGER REFERENCES [nemzetkozikuldemenyek] ([Id]), [Engedelyszam] NVARCHAR (50), [Dokumentumnev] NVARCHAR (100))");

            //nemzetkozikuldemenyekvamdatok tábla létrehozása
            execSqliteCommand(false, @"CREATE TABLE [nemzetkozikuldemenyekvamdatok] ([Id] INTEGER PRIMARY KEY NOT NULL, [KuldemenyId] REFERENCES [nemzetkozikuldemenyek] ([Id]), [AruMennyiseg] NUMERIC, [AruMennyisegEgysege] NVARCHAR (20), [AruMegnevezes] NVARCHAR (100), [AruErtek] NUMERIC, [VamTarifakod] NVARCHAR (50), [SzarmazasiOrszag] NVARCHAR (50), [NettoTomegMennyisegiEgyseg] NUMERIC)");
            // Reached only when every statement succeeded, because execSqliteCommand rethrows any
            // local failure.
            return string.Empty;
        }
    }
}
