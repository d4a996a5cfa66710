using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_24_2_3 : Migracio
    {
        public Migracio_8_24_2_3(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio { get { return "8.24.2.3"; } }
        protected override string Migralj()
        {
            // Belföldi levél (8.24.2.3) modified additional services relations
            execSqliteCommand(@"UPDATE [sclsKulonszolg] 
                                SET [sKizartKSzolgok] = 'K_BER,K_INV,K_TEP' 
                                WHERE [sSzolgCsopKod] = 'A_175' 
                                    AND [sKSzolgId]='K_LEH' 
                                    AND [sKSzolgKod]='LEH'");

            // Belföldi kisposta/ csomagküldemény (8.24.2.3) modified additional services relations
            execSqliteCommand(@"UPDATE [sclsKulonszolg] 
                                SET [sKizartKSzolgok] = 'K_PSZ,K_LEH' 
                                WHERE [sSzolgCsopKod] = 'A_175' 
                                    AND [sKSzolgId]='K_TEP' 
                                    AND [sKSzolgKod]='HAZ'");

            // After these two updates, K_FNK and K_IDA no longer exclude each other: neither new
            // list names the other. The list Migracio_8_20_3_1 gave K_IDA included K_FNK.
            execSqliteCommand(@"UPDATE [sclsKulonszolg] 
                                SET [sKizartKSzolgok] = 'K_MSZ,K_INV,K_IDO,K_EXT,K_EKE,K_AAA,K_RLC' 
                                WHERE [sSzolgCsopKod] = 'A_175' 
                                    AND [sKSzolgId]='K_FNK' 
                                    AND [sKSzolgKod]='FNK'");

            // This update also clears K_IDA's sAlapKSzolg to an empty string.
            execSqliteCommand(@"UPDATE [sclsKulonszolg] 
                                SET [sKizartKSzolgok] = 'K_MSZ,K_INV,K_EXT,K_EKE,K_AAA,K_RLC', 
                                    [sAlapKSzolg] = '' 
                                WHERE [sSzolgCsopKod] = 'A_175' 
                                    AND [sKSzolgId]='K_IDA' 
                                    AND [sKSzolgKod]='IDA'");
            return "";
        }
    }
}
