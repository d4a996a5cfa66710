/*
 * Rebuilds the time-window table Idoablakok from scratch, then adjusts service rules. It makes
 * K_IDO the base entry of K_IDA in A_175, deletes single entries from groups A_121, A_122, A_123,
 * A_2 and A_2_BPU, rewrites variant allow-lists and exclusion lists, and completes the mutual
 * K_FNK/K_IDA exclusion. As in the earlier migrations, each SET replaces a whole comma-separated
 * list.
 */
using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_19_4_1 : Migracio
    {
        public Migracio_8_19_4_1(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio => "8.19.4.1";


        protected override string Migralj()
        {
            //idősávok átírása

            execSqliteCommand("DELETE FROM Idoablakok");
            // The table was emptied just before, so these nine rows are its whole content
            // afterwards. objectname joins intervallum and soronkkezb with '#': '07:00-09:00' with
            // '4' gives '07:00-09:00#4'. oraszam matches the window's length, for example
            // 07:00-09:00 is 2 and 17:00-20:00 is 3. Every value is written as a quoted string.
            execSqliteCommand("INSERT INTO Idoablakok (objectname,intervallum,soronkkezb,oraszam) VALUES ('07:00-09:00#4','07:00-09:00','4','2')");
            execSqliteCommand("INSERT INTO Idoablakok (objectname,intervallum,soronkkezb,oraszam) VALUES ('08:00-12:00#4','08:00-12:00','4','4')");
            execSqliteCommand("INSERT INTO Idoablakok (objectname,intervallum,soronkkezb,oraszam) VALUES ('12:00-16:00#4','12:00-16:00','4','4')");
            execSqliteCommand("INSERT INTO Idoablakok (objectname,intervallum,soronkkezb,oraszam) VALUES ('17:00-20:00#4','17:00-20:00','4','3')");
            execSqliteCommand("INSERT INTO Idoablakok (objectname,intervallum,soronkkezb,oraszam) VALUES ('07:00-09:00#5','07:00-09:00','5','2')");
            execSqliteCommand("INSERT INTO Idoablakok (objectname,intervallum,soronkkezb,oraszam) VALUES ('08:00-12:00#5','08:00-12:00','5','4')");
            // Only one window is written for 6, while 4 has four, 5 has two and 7 has two.
            execSqliteCommand("INSERT INTO Idoablakok (objectname,intervallum,soronkkezb,oraszam) VALUES ('08:00-12:00#6','08:00-12:00','6','4')");
            execSqliteCommand("INSERT INTO Idoablakok (objectname,intervallum,soronkkezb,oraszam) VALUES ('08:00-10:00#7','08:00-10:00','7','2')");
            execSqliteCommand("INSERT INTO Idoablakok (objectname,intervallum,soronkkezb,oraszam) VALUES ('08:00-12:00#7','08:00-12:00','7','4')");

            // Menetrend időszolgáltatása igényelhetőként jelenjen meg
            execSqliteCommand("UPDATE sclsKulonSzolg SET sAlapKSzolg='K_IDO' WHERE sSzolgCsopKod='A_175' AND  sKSzolgId='K_IDA'");

            // These deletes match on sKSzolgKod 'TOR', which has no K_ prefix, rather than on
            // sKSzolgId. Each one is limited to a single group.
            execSqliteCommand("delete from sclsKulonszolg where sKSzolgKod = 'TOR' and sSzolgCsopKod = 'A_121'");
            execSqliteCommand("delete from sclsKulonszolg where sKSzolgKod = 'TOR' and sSzolgCsopKod = 'A_122'");

            // V_CSE_1 and V_CSG_1 get the same nine codes. V_CSG_2 keeps only five of them.
            execSqliteCommand("update sclsSzolgValtozat set sValKszolgok = 'K_UVT,K_ENY,K_LEZ,K_PSZ,K_TEV,K_TER,K_VNY,K_POT,K_VER' where sValtozatId = 'V_CSE_1'");
            execSqliteCommand("update sclsSzolgValtozat set sValKszolgok = 'K_UVT,K_ENY,K_LEZ,K_PSZ,K_TEV,K_TER,K_VNY,K_POT,K_VER' where sValtozatId = 'V_CSG_1'");
            execSqliteCommand("update sclsSzolgValtozat set sValKszolgok = 'K_ENY,K_LEZ,K_PSZ,K_TEV,K_TER' where sValtozatId = 'V_CSG_2'");

            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok = 'K_MSZ,K_INV,K_IDO,K_EXT,K_EKE,K_AAA,K_RLC,K_IDA' where sKSzolgId = 'K_FNK' and sSzolgCsopKod = 'A_175'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok = 'K_DU,K_MSZ,K_INV,K_EXT,K_EKE,K_AAA,K_RLC,K_FNK' where sKSzolgId = 'K_IDA' and sSzolgCsopKod = 'A_175'");

            // Each of these three deletes names both the entry and its group, so the same entry id
            // in other groups is left untouched.
            execSqliteCommand("delete from sclsKulonSzolg where sKSzolgId = 'K_UVT' and sSzolgCsopKod = 'A_123'");
            execSqliteCommand("delete from sclsKulonSzolg where sKSzolgId = 'K_EFF' and sSzolgCsopKod = 'A_2'");
            execSqliteCommand("delete from sclsKulonSzolg where sKSzolgId = 'K_EFC' and sSzolgCsopKod = 'A_2_BPU'");
            // K_TEL in group A_2 is left excluding only K_TEV and K_SKZ.
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok = 'K_TEV,K_SKZ' where sKSzolgId = 'K_TEL' and sSzolgCsopKod = 'A_2'");


            // V_BPU_1 and V_BPU_2 share K_TEV, K_SKZ and K_MP, and differ in the rest of their
            // lists.
            execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok = 'K_TEV,K_SKZ,K_MP,K_TEL,K_PSZ' where sValtozatId = 'V_BPU_1'");
            execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok = 'K_TEV,K_SKZ,K_MP,K_HAZ,K_UT0,K_UT1' where sValtozatId = 'V_BPU_2'");
            execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok = 'K_ENY,K_LEZ,K_VNY,K_POT,K_VER' where sValtozatId = 'V_EUP_1'");
            execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok = 'K_LEZ,K_VNY,K_POT,K_VER' where sValtozatId = 'V_EUP_2'");
            // The empty string is returned after the last variant update.
            return "";
        }
    }
}
