using System;
using System.Data.SQLite;

namespace SetupHelper
{
    /// <summary>
    /// 8.16.1.5-es migráció
    /// </summary>
    internal class Migracio_8_16_1_5 : Migracio
    {
        /// <summary>
        /// The path is handed to the base Migracio, and every statement below runs against that
        /// database file.
        /// </summary>
        public Migracio_8_16_1_5(string globalDbFilePath)
            : base(globalDbFilePath)
        {
        }

        /// <summary>
        /// This is the database version this step brings the database to.
        /// </summary>
        public override string CelVerzio => "8.16.1.5";

        /// <summary>
        /// Runs the migration as a flat sequence of statements. It writes two variant rows in
        /// sclsSzolgValtozat, their two sclsSzolgaltatas rows, seventeen sclsTipusXSzolg route
        /// rows, nine sclsKulonSzolg rows and two sclsPostaiTermek rows, then makes one
        /// parameterised UPDATE of the template in Beallitasok. There are no conditions or loops,
        /// and every INSERT is unconditional, so the statements assume none of these rows exist
        /// yet. The empty string is returned only after the last statement has been issued.
        /// </summary>
        protected override string Migralj()
        {
            //Inverz DALVORIX Europe Standard szolgáltatás
            execSqliteCommand("INSERT INTO sclsSzolgValtozat(sValtozatId,sNev,sSzolg,sAlapKSzolg,bFpAdatrogz,bGpAdatrogz,bKezbAdatrogz,sValKSzolgok,iSorrend) " +
                "VALUES('V_HAI_1','Inverz DALVORIX Europe Standard','A_125_HAI','K_INV',0,1,1,'K_TEP,K_TER',40)");

            //DALVORIX Europe Standard szolgáltatás
            execSqliteCommand("INSERT INTO sclsSzolgValtozat(sValtozatId,sNev,sSzolg,sAlapKSzolg,bFpAdatrogz,bGpAdatrogz,bKezbAdatrogz,sValKSzolgok,iSorrend) " +
                "VALUES('V_HAR_1','DALVORIX Europe Standard','A_125_HAR','',0,1,1,'K_TER,K_ENY,K_TEP',40)");


            //szolgáltatás definiálása Inverz DALVORIX Europe Standardra
            execSqliteCommand("INSERT INTO sclsSzolgaltatas " +
                "(sNev,sRovNev,sAFAId,iKezelesiMod,sErtRelacio,bEloreBerment,sKezbSzolgId,sAlapKSzolgok,sSzolgId) " +
                "VALUES ('Inverz DALVORIX Europe Standard','Inverz DALVORIX Eu Std','A3',2,'K',0,'','K_INV','A_125_HAI')");

            //szolgáltatás definiálása DALVORIX Europe Standardra
            execSqliteCommand("INSERT INTO sclsSzolgaltatas " +
                "(sNev,sRovNev,sAFAId,iKezelesiMod,sErtRelacio,bEloreBerment,sKezbSzolgId,sAlapKSzolgok,sSzolgId) " +
                "VALUES ('DALVORIX Europe Standard','DALVORIX Eu Std','A3',2,'K',0,'','','A_125_HAR')");

            //szolgáltatás járatok DALVORIX Europe Standard szolgáltatásokhoz

            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'AT',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // Each destination country gets its own route row. The rows are identical except for
            // sOrszKod, so adding a country means copying a row and changing only the code.
            // sFormat and sMVKO hold the same format string.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'BE',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // The sSzolg value A_125_HAR in these rows is the sSzolgId of the second
            // sclsSzolgaltatas row above and the sSzolg of variant V_HAR_1. The three tables are
            // tied together only by this repeated string, so renaming the service id means
            // changing it in every one of these statements.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'CZ',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // sPTermek P_HAR names the product that is inserted into sclsPostaiTermek near the end
            // of this method. The route rows are therefore written before the product row they
            // name, and both ids have to be kept in step when editing either statement.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'DE',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // sKuldTipus JJH30 and iHossz 20 are the same in every route row. sFormat and sMVKO
            // both begin with that same JJH30 text, followed by #-separated fields. Those fields
            // are copied unchanged from row to row and are not built from any other column here.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'DK',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // sNev repeats the service name used for A_125_HAR in sclsSzolgaltatas and
            // sclsSzolgValtozat. It is written out as a literal in each statement rather than
            // looked up, so a name change has to be made in every row.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'EE',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // iKezelesiMod 2 and sErtRelacio 'K' match the values given to both services in
            // sclsSzolgaltatas and to every special service added below. Each route row therefore
            // agrees with its service on these two columns.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'FI',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // Several columns are blank strings or zero in every route row, including HU.
            // sSzolgViszony, sAlapertKSz, sKotKSz, sErtPosta, sEgysRakTip, sFormatOld and sValKSz
            // are empty, and bAlapszValaszt is 0.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'FR',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // The country codes in these A_125_HAR rows run in alphabetical order from AT to SK,
            // sixteen rows in all. HU is not among them and gets its own row at the end with
            // different values.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'LT',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // Each row is a separate INSERT with its country code written as a literal. Adding or
            // removing a country therefore touches only its own statement, with no list or loop
            // elsewhere to update.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'LU',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // Every value is written as a SQL literal inside the command string, unlike the
            // template update at the end, which passes its text as a parameter. None of the
            // literals here contain a quote that would need escaping.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'LV',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // The VALUES lists mix tabs and spaces between values. SQLite ignores that whitespace
            // between tokens, so only the values themselves matter when a row is copied.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'NL',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // The column list names nineteen columns, and each VALUES list supplies nineteen
            // values in the same order. A copied or edited row must keep that count and order, or
            // SQLite rejects the statement.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'NO',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // The boolean columns bCsakKezb and bAlapszValaszt are written as the integers 0 and
            // 1. This is the same form used for bFpAdatrogz and bGpAdatrogz in the variant and
            // product rows.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'PL',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // sValKSz is empty in every route row, so the route rows name no special services. The
            // special-service ids for this service appear only in V_HAR_1's sValKSzolgok and in
            // the sclsKulonSzolg rows below.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'SE',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // This SK row is the last A_125_HAR route. Its SK country code in sOrszKod is
            // unrelated to the SK special-service code inserted for A_125_HAR further down, which
            // sits in sKSzolgKod of sclsKulonSzolg.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'SK',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // The HU row is the only one with bCsakKezb=1. It points at product P_HAI and the
            // Inverz name, and sSzolg is A_125_HAI.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) " +
                "VALUES ('JJH30',20,'HU',1,'A_125_HAI',2,'P_HAI', 'K',   '',  '',  '',  '',  'Inverz DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");


            //Különszolgáltatások felvétele: A_125_HAI, A_125_HAR
            //HAZ, UV, TER, SK, KOR

            //HAZ
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgKod,sSzolgCsopKod,sKSzolgId,sNev,sAFAId,sAlapKSzolg,sKizartKSzolgok,sCsereKSzolgok,sTartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCimDijKisero,bIsExtra,sImportKod) " +
                "values ('HAZ','A_125_HAI','K_TEP','Felvétel háznál','','','','','',2,'K','F','&Felv.háznál','',0,'')");

            //UV
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgKod,sSzolgCsopKod,sKSzolgId,sNev,sAFAId,sAlapKSzolg,sKizartKSzolgok,sCsereKSzolgok,sTartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCimDijKisero,bIsExtra,sImportKod) " +
                "values('UV','A_125_HAR','K_UVT','Utánvétel','','','','','',2,'K','U','&Utánvétel','', 0, '')");

            //TER
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgKod,sSzolgCsopKod,sKSzolgId,sNev,sAFAId,sAlapKSzolg,sKizartKSzolgok,sCsereKSzolgok,sTartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCimDijKisero,bIsExtra,sImportKod) " +
                "values ('TER','A_125_HAR','K_TER','Terjedelmes','','','','','',2,'K','J','Terjede&lmes','',0,'')");
            // Saját kezébe is registered only for group A_125_HAR.
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgKod,sSzolgCsopKod,sKSzolgId,sNev,sAFAId,sAlapKSzolg,sKizartKSzolgok,sCsereKSzolgok,sTartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCimDijKisero,bIsExtra,sImportKod) " +
                "values('SK','A_125_HAR','K_SKZ','Saját kezébe','','','','','',2,'K','K','Saját &kez.','', 0, '')");
            // Életkor ellenőrzése is registered only for group A_125_HAR.
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgKod,sSzolgCsopKod,sKSzolgId,sNev,sAFAId,sAlapKSzolg,sKizartKSzolgok,sCsereKSzolgok,sTartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCimDijKisero,bIsExtra,sImportKod) " +
                "values ('KOR','A_125_HAR','K_KOR','Életkor ellenőrzése','','','','','',2,'K','É','&Életkor ell.','',0,'')");

            //Inverz extrák és további különszolgáltatások
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgKod,sSzolgCsopKod,sKSzolgId,sNev,sAFAId,sAlapKSzolg,sKizartKSzolgok,sCsereKSzolgok,sTartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCimDijKisero,bIsExtra,sImportKod) " +
                "values('INV','A_125_HAI','K_INV','Inverz szolgáltatás','','','','','',2,'K','V','In&verz','', 0, '')");
            // Special services are stored per service group. TER therefore appears once for
            // A_125_HAI here and once for A_125_HAR above, with the same K_TER id and button text.
            // K_TER is listed in both V_HAI_1 and V_HAR_1.
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgKod,sSzolgCsopKod,sKSzolgId,sNev,sAFAId,sAlapKSzolg,sKizartKSzolgok,sCsereKSzolgok,sTartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCimDijKisero,bIsExtra,sImportKod) " +
                "values ('TER','A_125_HAI','K_TER','Terjedelmes','','','','','',2,'K','J','Terjede&lmes','',0,'')");
            // This row uses the HAZ code and the K_TEP id, like the A_125_HAI row, but under
            // A_125_HAR. Its sRovKod 'F' and button text are shared with the HAZ row for
            // A_125_HAI.
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgKod,sSzolgCsopKod,sKSzolgId,sNev,sAFAId,sAlapKSzolg,sKizartKSzolgok,sCsereKSzolgok,sTartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCimDijKisero,bIsExtra,sImportKod) " +
                "values('HAZ','A_125_HAR','K_TEP','Telephelyi felvétel','','','','','',2,'K','F','&Felv.háznál','', 0, '')");
            // K_ENY appears only in V_HAR_1's sValKSzolgok, so it is added only for A_125_HAR.
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgKod,sSzolgCsopKod,sKSzolgId,sNev,sAFAId,sAlapKSzolg,sKizartKSzolgok,sCsereKSzolgok,sTartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCimDijKisero,bIsExtra,sImportKod) " +
                "values ('ENY','A_125_HAR','K_ENY','Értéknyilvánítás','','','','','',2,'K','E','Ér&téknyilv.','',0,'')");

            //szolgáltatás előfordulás létrehozása A_125_HAI-nek
            execSqliteCommand("insert into sclsPostaiTermek (sNev,sRovNev,sSzolgCsop,sPTermekId,bFpAdatrogz,bGpAdatrogz,iSorrend) " +
                "values ('Inverz DALVORIX Europe Standard','Inv. DALVORIX Europe St.','A_125','P_HAI',0,1,74)");

            //szolgáltatás előfordulás létrehozása A_125_HAR-nak
            execSqliteCommand("insert into sclsPostaiTermek (sNev,sRovNev,sSzolgCsop,sPTermekId,bFpAdatrogz,bGpAdatrogz,iSorrend) " +
                "values ('DALVORIX Europe Standard','DALVORIX Europe St.','A_125','P_HAR',0,1,75)");

            #region TEBEALLPOSTA_TEMPLATE
            //email template módosítás
            string c = "<!DOCTYPE html PUBLIC \"-//W3C//DTD XHTML 1.1//EN\" \"http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd\"><html xmlns=\"http://www.w3.org/1999/xhtml\" ><head><meta content=\"text/html; charset=utf-8\" http-equiv=\"Content-Type\">" +
                "   <style type=\"text/css\">p.MsoNormal\t{margin-bottom:.0001pt;\tfont-size:11.0pt;\tfont-family:\"Calibri\",\"sans-serif\";\t        margin-left: 0cm;            margin-right: 0cm;            margin-top: 0cm;        }" +
                "        .style1        {              width: 152px;          }" +
                "          .style4          {              width: 193px;          }" +
                "          .style5          {              width: 130px;          }" +
                "          .style6          {              width: 142px;          }" +
                "    </style></head><body> <div style=\"width:100%;\">" +
                "    <div  style=\" text-align:left;width:90%;white-space:pre-line; float:left;vertical-align:top ;\" >" +
                "    <span style=\"min-height:40px;width:80%;max-width:40px; white-space:pre-line; vertical-align:top;\">" +
                "        Tisztelt&nbsp; |CIMZETT|!        <br />" +
                "          |TEXT|" +
                "    </span>" +
                "      <br />" +
                "    <div>" +
                "     Az Ön küldeményeit a feladást követően az DALVORIX szállítja.<br /><br />Küldeménye(i) felől – szükség esetén - az alábbi elérhetőségeken érdeklődhet:<br /><br /><div >Telefonon: +36 1 767-8272 / 1. menüpont (munkanapokon 08:00 – 19:00 között)<br /><br />E-mailben: ugyfelszolgalat@posta.hu<br /><br /></div>A küldemény a feladás után " +
                " nyomonkövethető a <a href=\"http://posta.hu/ugyfelszolgalat/nyomkovetes\">http://posta.hu/ugyfelszolgalat/nyomkovetes</a>oldalon és a lenti küldeményazonosító(k)ra kattintva." +
                "    </div>" +
                "    <div>" +
                "         |TABLE|" +
                "    </div>" +
                "   </div>" +
                "          </div></body></html>";

            // The template is passed as a parameter because it is full of double quotes and markup
            // that would break an inline literal. UPDATE only changes an existing
            // TEBEALLPOSTA_TEMPLATE row; if that key is absent, nothing is written. The |CIMZETT|,
            // |TEXT| and |TABLE| placeholders must be kept exactly as written in the template.
            execSqliteCommand("update Beallitasok set ertek=@ertek where kulcs = 'TEBEALLPOSTA_TEMPLATE'", new SQLiteParameter("@ertek", c));
            #endregion

            // An empty string is returned on completion.
            return "";
        }

    }
}
