using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_15_2_9 : Migracio
    {
        public Migracio_8_15_2_9(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio { get { return "8.15.2.9"; } }
        protected override string Migralj()
        {
            execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok='K_ENY,K_IDO,K_ORZ,K_TEP,K_TER,K_TOR,K_ANT,K_HUL' where sValtozatId = 'V_UZL_3'");
            // K_INV's list names K_EKE, K_EXT, K_PSZ, K_FNK and K_KNY, and each of the five
            // updates after it puts K_INV into that row's own list. Each SET replaces the whole
            // comma-separated string rather than appending to it, and a WHERE that matches no row
            // changes nothing.
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_TEV,K_SKZ,K_ESZ,K_AAA,K_UVT,K_DU,K_MSZ,K_ALA,K_ZSK,K_BER,K_AAT,K_DOK,K_LEH,K_RLC,K_IDA,K_EKE,K_EXT,K_PSZ,K_FNK,K_KNY' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_INV'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_TER,K_DU,K_MSZ,K_EXT,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_EKE'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_TER,K_EKE,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_EXT'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_BER,K_TEP,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_PSZ'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_IDO,K_MSZ,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_FNK'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_KNY'");

            return "";
        }
    }
}
