-- Schema of the shared global database (Global.dat): master data, addresses, users, sessions and
-- locks. GlobalDatabaseTemplate.dat is made from this file.
-- DatabaseTemplates.resx embeds GlobalDatabaseTemplate.dat; after a change here, make it anew, e.g. with
--   python3 -c "import sqlite3,sys; sqlite3.connect(sys.argv[2]).executescript(open(sys.argv[1]).read())" Global.sql GlobalDatabaseTemplate.dat
-- (delete the old file first). A test (tests/.../DataRepository) checks that the two match.
-- The Verzio row marks the template as current for the global migrations (SetupHelper).

PRAGMA page_size = 1024;

CREATE TABLE [Beallitasok] ([Kulcs] NVARCHAR (200) PRIMARY KEY NOT NULL COLLATE NOCASE, [Ertek] TEXT);

CREATE TABLE [Felhasznalok] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [Azonosito] NVARCHAR (100) COLLATE NOCASE, [Jelszo] NVARCHAR (500), [Alapertelmezett] BIT NOT NULL DEFAULT 0, [FelhasznaloNev] NVARCHAR (200) COLLATE NOCASE, [AdatFajl] NVARCHAR (500) COLLATE NOCASE, [KulfoldiAdoAlany] BIT NOT NULL DEFAULT 0, [UgyfelKod] NVARCHAR (100) COLLATE NOCASE, [UgyfelfajlImportKell] INTEGER NOT NULL DEFAULT 0, [AktivaciosKod] NVARCHAR (500));

CREATE TABLE [Session] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [GepNev] NVARCHAR (200), [IpCim] NVARCHAR (100), [Created] DATETIME NOT NULL, [LastUpdate] DATETIME NOT NULL, [IsAktiv] BIT NOT NULL DEFAULT 0, [PId] NVARCHAR (100), [UserName] NVARCHAR (200));

CREATE TABLE [Lock] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [Nev] NVARCHAR (100) NOT NULL, [Param] NVARCHAR (500) NOT NULL DEFAULT '', [RW] NVARCHAR (10), [TranId] NVARCHAR (100), [SessionId] INTEGER NOT NULL, [Date] DATETIME NOT NULL);

CREATE TABLE [IrasvedettAdat] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [FajlNev] NVARCHAR (500) COLLATE NOCASE, [BetoltesDatuma] DATETIME NOT NULL, [EloallitasDatuma] DATETIME NOT NULL, [LetoltesDatuma] DATETIME NOT NULL, [Tartalom] TEXT);

CREATE TABLE [EmailSzolgaltatok] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [Nev] NVARCHAR (200), [SMTP_SERVER_NAME] NVARCHAR (200), [SMTP_PORT] INTEGER, [SMTP_IS_SSL_ENABLED] BIT, [SMTP_IS_NEED_AUTH] BIT, [SMTP_USER_NAME] NVARCHAR (200), [SMTP_PASSWORD] NVARCHAR (500));

CREATE TABLE [Cimadatok] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [Irszam] NVARCHAR (10) COLLATE NOCASE, [Telepules] NVARCHAR (64) COLLATE NOCASE, [Megnevezes] NVARCHAR (100) COLLATE NOCASE, [Leiras] NVARCHAR (500) COLLATE NOCASE, [CimTipus] INTEGER NOT NULL DEFAULT 0, [Jelleg] NVARCHAR (80) COLLATE NOCASE, [Hazszam] NVARCHAR (30) COLLATE NOCASE, [KozteruletNev] NVARCHAR (80) COLLATE NOCASE);

CREATE TABLE [irszam] ([telepules] NVARCHAR (64) COLLATE NOCASE, [irsz] NVARCHAR (16) COLLATE NOCASE, [szolg] NVARCHAR (255) COLLATE NOCASE, [Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL);
CREATE INDEX [irszam_irszam_idx] ON [irszam] ([irsz] DESC, [telepules] DESC);

CREATE TABLE [Kozteruletek] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [KozteruletNev] NVARCHAR (80) COLLATE NOCASE, [Jelleg] NVARCHAR (80) COLLATE NOCASE, [IrszamId] INTEGER NOT NULL, FOREIGN KEY ([IrszamId]) REFERENCES [irszam] ([Id]));
CREATE INDEX [Kozteruletek_IrszamId_idx] ON [Kozteruletek] ([IrszamId]);

CREATE TABLE [kozteruletek_temp] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [KozteruletNev] NVARCHAR (80) COLLATE NOCASE, [Jelleg] NVARCHAR (80) COLLATE NOCASE, [Irsz] NVARCHAR (16) COLLATE NOCASE, [Telepules] NVARCHAR (64) COLLATE NOCASE);

CREATE TABLE [Jellegek] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [Nev] NVARCHAR (80) COLLATE NOCASE);

CREATE TABLE [Idoablakok] ([objectname] NVARCHAR (100) PRIMARY KEY, [intervallum] NVARCHAR (100), [soronkkezb] NVARCHAR (100), [oraszam] NVARCHAR (100));

CREATE TABLE [Hulladekok] ([objectname] VARCHAR (100) PRIMARY KEY, [ewckod] VARCHAR (100), [megnevezes] VARCHAR (500), [rovidnev] VARCHAR (100));

CREATE TABLE [Orszagok] ([objectname] VARCHAR (100) PRIMARY KEY, [sOrszId] VARCHAR (20), [sNev] VARCHAR (100), [sLevVszlt] VARCHAR (10), [sCsomVszlt] VARCHAR (10), [sEMSVszlt] VARCHAR (10), [sFaxVszlt] VARCHAR (10), [sTavVszlt] VARCHAR (10), [sHivoKod] VARCHAR (10), [bShengeni] BOOLEAN NOT NULL DEFAULT 0, [sNevA] VARCHAR (100));

CREATE TABLE [Valutak] ([objectname] VARCHAR (100) PRIMARY KEY, [sValutanemId] VARCHAR (30), [sNev] VARCHAR (100), [sTipus] VARCHAR (10), [sJel] VARCHAR (10));

CREATE TABLE [Valasztasok] ([sLista] NVARCHAR (50) NOT NULL, [sKod] NVARCHAR (10) NOT NULL, [sNev] NVARCHAR (50) NOT NULL, [sRovNev] NVARCHAR (20) NULL, [sParam] NVARCHAR (30) NULL, PRIMARY KEY ([sLista], [sKod]));

CREATE TABLE [sclsSzolgaltatas] ([sSzolgId] NVARCHAR (20) PRIMARY KEY NOT NULL, [sNev] NVARCHAR (100), [sRovNev] NVARCHAR (50), [sAFAId] NVARCHAR (10), [iKezelesiMod] INTEGER NOT NULL DEFAULT 0, [sErtRelacio] NVARCHAR (10), [bEloreBerment] BIT NOT NULL DEFAULT 0, [sKezbSzolgId] NVARCHAR (20), [sAlapKSzolgok] NVARCHAR (500));

CREATE TABLE [sclsKulonSzolg] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [sKSzolgId] NVARCHAR (20), [sSzolgCsopKod] NVARCHAR (20), [sNev] NVARCHAR (100), [sKSzolgKod] NVARCHAR (10), [sAFAId] NVARCHAR (10), [sAlapKSzolg] NVARCHAR (100), [sKizartKSzolgok] NVARCHAR (500), [iKezelesiMod] INTEGER NOT NULL DEFAULT 0, [sErtRelacio] NVARCHAR (10), [sRovKod] NVARCHAR (10), [sGombNev] NVARCHAR (50), [sCsereKSzolgok] NVARCHAR (500), [sTartKSzolgok] NVARCHAR (500), [sCimDijKisero] NVARCHAR (10), [bIsExtra] BIT NOT NULL DEFAULT 0, [sImportKod] NVARCHAR (20));

CREATE TABLE [sclsSzolgValtozat] ([sValtozatId] NVARCHAR (20) PRIMARY KEY NOT NULL, [sNev] NVARCHAR (100), [sSzolg] NVARCHAR (20), [sAlapKSzolg] NVARCHAR (100), [bFpAdatrogz] BIT NOT NULL DEFAULT 0, [bGpAdatrogz] BIT NOT NULL DEFAULT 0, [bKezbAdatrogz] BIT NOT NULL DEFAULT 0, [sValKSzolgok] NVARCHAR (500), [iSorrend] INTEGER NOT NULL DEFAULT 0);

CREATE TABLE [sclsPostaiTermek] ([sPTermekId] NVARCHAR (20) PRIMARY KEY NOT NULL, [sNev] NVARCHAR (100), [sRovNev] NVARCHAR (50), [sSzolgCsop] NVARCHAR (20), [bFpAdatrogz] BIT NOT NULL DEFAULT 0, [bGpAdatrogz] BIT NOT NULL DEFAULT 0, [iSorrend] INTEGER NOT NULL DEFAULT 0);

CREATE TABLE [sclsKorzetSzam] ([sKorzet] NVARCHAR (20) PRIMARY KEY NOT NULL, [lHossz] INTEGER NOT NULL DEFAULT 0);

CREATE TABLE [sclsTipusXSzolg] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [sKuldTipus] NVARCHAR (20), [iHossz] INTEGER NOT NULL DEFAULT 0, [sOrszKod] NVARCHAR (10), [bCsakKezb] BIT NOT NULL DEFAULT 0, [sSzolg] NVARCHAR (20), [iKezelesiMod] INTEGER NOT NULL DEFAULT 0, [sPTermek] NVARCHAR (20), [sErtRelacio] NVARCHAR (10), [sSzolgViszony] NVARCHAR (20), [sAlapertKSz] NVARCHAR (200), [sKotKSz] NVARCHAR (200), [sErtPosta] NVARCHAR (20), [sNev] NVARCHAR (100), [sEgysRakTip] NVARCHAR (20), [sFormat] NVARCHAR (100), [sMVKO] NVARCHAR (20), [sFormatOld] NVARCHAR (100), [bAlapszValaszt] BIT NOT NULL DEFAULT 0, [sValKSz] NVARCHAR (500));

CREATE TABLE [sclsBOFelsorolasok] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, [sLista] NVARCHAR (50) NOT NULL, [sKod] NVARCHAR (20) NOT NULL, [sNev] NVARCHAR (100), [sRovNev] NVARCHAR (50), [sParam] NVARCHAR (100));
CREATE UNIQUE INDEX [sclsBOFelsorolasok_uc_ListaKod] ON [sclsBOFelsorolasok] ([sLista], [sKod]);

INSERT INTO [Beallitasok] ([Kulcs], [Ertek]) VALUES ('Verzio', '8.25.3.2');
-- The informational mail's templates (BeallitasokManager.GetTajekoztatoEmailBeallitasPostaTemplate): the text that
-- the latest migration writes (SetupHelper Migracio_8_18_1_5); no migration writes the shipment template.
INSERT INTO [Beallitasok] ([Kulcs], [Ertek]) VALUES ('TEBEALLPOSTA_TEMPLATE', '<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.1//EN" "http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd"><html xmlns="http://www.w3.org/1999/xhtml" ><head><meta content="text/html; charset=utf-8" http-equiv="Content-Type">   <style type="text/css">p.MsoNormal	{margin-bottom:.0001pt;	font-size:11.0pt;	font-family:"Calibri","sans-serif";	        margin-left: 0cm;            margin-right: 0cm;            margin-top: 0cm;        }        .style1        {              width: 152px;          }          .style4          {              width: 193px;          }          .style5          {              width: 130px;          }          .style6          {              width: 142px;          }    </style></head><body> <div style="width:100%;">    <div  style=" text-align:left;width:90%;white-space:pre-line; float:left;vertical-align:top ;" >    <span style="min-height:40px;width:80%;max-width:40px; white-space:pre-line; vertical-align:top;">        Tisztelt&nbsp; |CIMZETT|!        <br />          |TEXT|    </span>      <br />    <div>     Az Ön küldeményeit a feladást követően az DALVORIX szállítja.<br />Küldeménye(i) felől – szükség esetén – a Magyar Posta<a href="https://www.posta.hu/ugyfelszolgalat"> ügyfélszolgálatán</a> érdeklődhet.<br />A küldemény a feladás után  nyomonkövethető a <a href="https://posta.hu/ugyfelszolgalat/nyomkovetes">https://posta.hu/ugyfelszolgalat/nyomkovetes</a> oldalon és a lenti küldeményazonosító(k)ra kattintva.<br/><div>         |TABLE|    </div>   </div>          </div></body></html>');
INSERT INTO [Beallitasok] ([Kulcs], [Ertek]) VALUES ('TEBEALLPOSTA_KULDTEMPLATE', '');
