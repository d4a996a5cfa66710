/*
 * Rewrites service-combination rules. It sets the allowed-list sValKSzolgok for variants V_HAR_1,
 * V_UZL_1 and V_UZL_2, and replaces the comma-separated exclusion list sKizartKSzolgok for
 * thirteen entries in group A_175. It then removes every K_ESZ and K_ZSK row. Each SET overwrites
 * the whole list rather than appending to it, so a later migration that edits one of these entries
 * must restate its full list.
 */
using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_18_3_2 : Migracio
    {
        public Migracio_8_18_3_2(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio => "8.18.3.2";


        protected override string Migralj()
        {
            // The whole list is replaced, so any code not named here is no longer allowed for
            // V_HAR_1.
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_TER,K_ENY,K_TEP,K_UVT' WHERE sValtozatId='V_HAR_1'");

            //*************** UZL *****************
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_EKE,K_AAA,K_RLC,K_EXT,K_INV,K_BER' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_CSE'");
            // Exclusions are stored per entry. K_DU lists K_MSZ and K_MSZ lists K_DU, so keeping a
            // pair mutual means editing both rows.
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_MSZ,K_IDA,K_INV,K_EKE,K_AAA,K_RLC' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_DU'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_DU,K_MSZ,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_IDA'");
            // K_INV gets the longest list in this step, 18 codes. It excludes almost every other
            // entry edited here.
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_TEV,K_SKZ,K_AAA,K_UVT,K_DU,K_MSZ,K_ALA,K_BER,K_AAT,K_DOK,K_LEH,K_RLC,K_IDA,K_EKE,K_EXT,K_PSZ,K_FNK,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_INV'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_DU,K_IDA,K_INV,K_EKE,K_AAA,K_RLC,K_FNK' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_MSZ'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_AAA,K_SKZ,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_ALA'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_AAA,K_ALA,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_SKZ'");
            // K_TEV, K_UVT and K_DOK each exclude only K_INV, which matches K_INV excluding them.
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_TEV'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_UVT'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_AAA,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_AAT'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_AAT,K_ALA,K_SKZ,K_INV,K_DU,K_MSZ,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_AAA'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_DOK'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_LEH,K_PSZ,K_INV,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_BER'");

            // V_UZL_1 and the next line's V_UZL_2 receive the same 25-code list, so both variants
            // offer identical choices.
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_DU,K_EKE,K_ENY,K_IDO,K_MSZ,K_ORZ,K_RLC,K_SKZ,K_TEP,K_TER,K_TEV,K_TOR,K_PSZ,K_LEH,K_IDA,K_ANT,K_EXT,K_FNK,K_KNY,K_CSE' WHERE sValtozatId='V_UZL_1'");
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_DU,K_EKE,K_ENY,K_IDO,K_MSZ,K_ORZ,K_RLC,K_SKZ,K_TEP,K_TER,K_TEV,K_TOR,K_PSZ,K_LEH,K_IDA,K_ANT,K_EXT,K_FNK,K_KNY,K_CSE' WHERE sValtozatId='V_UZL_2'");

            //****** DALVORIX szerződések *********
            execSqliteCommand("DELETE FROM sclsKulonSzolg WHERE sKSzolgId = 'K_ESZ'");
            // The two deletes have no sSzolgCsopKod filter, so they remove K_ESZ and K_ZSK from
            // every group, not only A_175.
            execSqliteCommand("DELETE FROM sclsKulonSzolg WHERE sKSzolgId = 'K_ZSK'");

            // An empty string is returned after the deletes.
            return "";
        }
    }
}
