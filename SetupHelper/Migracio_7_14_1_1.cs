namespace SetupHelper
{
    internal class Migracio_7_14_1_1 : Migracio
    {
        public Migracio_7_14_1_1(string globalDbFilePath) : base(globalDbFilePath)
        {
        }

        public override string CelVerzio => "7.14.1.1";

        protected override string Migralj()
        {
            // Among the nine codes set here the exclusions are mutual: K_DU lists K_IDA and K_IDA
            // lists K_DU, and every other pair of these codes works the same way. Changing one
            // list therefore means checking the lists of its partners.
            base.execSqliteCommand("update sclsKulonszolg set sKizartKSzolgok='K_MSZ,K_ESZ,K_IDA,K_INV,K_ZSK,K_EKE,K_AAA,K_RLC' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_DU'");
            base.execSqliteCommand("update sclsKulonszolg set sKizartKSzolgok='K_MSZ,K_DU,K_IDA,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_ESZ'");
            base.execSqliteCommand("update sclsKulonszolg set sKizartKSzolgok='K_ESZ,K_DU,K_ZSK,K_IDA,K_INV,K_EKE,K_AAA,K_RLC' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_MSZ'");
            base.execSqliteCommand("update sclsKulonszolg set sKizartKSzolgok='K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_MSZ,K_SKZ,K_TEV,K_UVT,K_INV,K_DU' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_ZSK'");
            base.execSqliteCommand("update sclsKulonszolg set sKizartKSzolgok='K_TER,K_RLC,K_DU,K_MSZ' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_EKE'");
            base.execSqliteCommand("update sclsKulonszolg set sKizartKSzolgok='K_AAT,K_ALA,K_SKZ,K_ZSK,K_INV,K_DU,K_MSZ' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_AAA'");
            base.execSqliteCommand("update sclsKulonszolg set sKizartKSzolgok='K_EKE,K_DU,K_MSZ' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_RLC'");
            base.execSqliteCommand("update sclsKulonszolg set sKizartKSzolgok='K_EFF,K_TEV,K_SKZ,K_ESZ,K_AAA,K_UVT,K_DU,K_MSZ,K_ALA,K_ZSK,K_BER,K_AAT,K_DOK,K_LEH' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_INV'");
            base.execSqliteCommand("update sclsKulonszolg set sKizartKSzolgok='K_DU,K_ESZ,K_MSZ' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_IDA'");
            // An empty string tells the base class to insert a Migracio row marked successful, so
            // this version is skipped from then on.
            return "";
        }
    }
}
