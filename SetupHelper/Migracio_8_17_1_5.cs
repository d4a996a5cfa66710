/*
 * Adds seven rows to sclsTipusXSzolg that are the same JJH30 entry repeated for the country codes
 * BG, GB, PT, RO, ES, HR and IE, and differ only in sOrszKod. The class fits into the Migracio
 * base in three ways: its constructor passes the database path on, CelVerzio names the target as a
 * constant, and the Migralj override runs the statements in order and then returns an empty
 * string.
 */
using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_17_1_5 : Migracio
    {
        /// <summary>
        /// The path goes straight to the base constructor, and this class keeps no state of its
        /// own.
        /// </summary>
        public Migracio_8_17_1_5(string globalDbFilePath) : base(globalDbFilePath) { }
        /// <summary>
        /// A fixed string that nothing in this class compares or parses.
        /// </summary>
        public override string CelVerzio => "8.17.1.5";


        protected override string Migralj()
        {
            // These are plain INSERTs with no conflict clause, so a second run of Migralj tries to
            // add the same seven rows again. Whether that adds duplicates or fails depends on the
            // table's constraints. sFormat and sMVKO get the same hash-separated value, and
            // sFormatOld and sValKSz are stored as empty strings.
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) VALUES ('JJH30',20,'BG',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) VALUES ('JJH30',20,'GB',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) VALUES ('JJH30',20,'PT',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) VALUES ('JJH30',20,'RO',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) VALUES ('JJH30',20,'ES',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) VALUES ('JJH30',20,'HR',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            execSqliteCommand("INSERT INTO sclsTipusXSzolg (sKuldTipus,iHossz,sOrszKod,bCsakKezb,sSzolg,iKezelesiMod,sPTermek,sErtRelacio,sSzolgViszony,sAlapertKSz,sKotKSz,sErtPosta,sNev,sEgysRakTip,sFormat,sMVKO,sFormatOld,bAlapszValaszt,sValKSz) VALUES ('JJH30',20,'IE',0,'A_125_HAR',2,'P_HAR', 'K',   '',  '',  '',  '',  'DALVORIX Europe Standard', '',  'JJH30#00#00#15#00#00#'	,'JJH30#00#00#15#00#00#',	'',	0	,'')");
            // Success is signalled by an empty string, and no message is built on any path.
            return "";
        }
    }
}
