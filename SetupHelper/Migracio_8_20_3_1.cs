/*
 * Brings the global SQLite database to version 8.20.3.1. It widens the code lists of two service
 * variants, removes the K_DU row from group A_175 and rewrites several A_175 exclusion lists.
 * Migralj runs each statement through execSqliteCommand in the order written and returns an empty
 * string. CelVerzio gives the target version, and the constructor passes the database path to
 * Migracio.
 */
using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_20_3_1 : Migracio
    {
        public Migracio_8_20_3_1(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio { get { return "8.20.3.1";  } }
        protected override string Migralj()
        {
            /* 
            *  Additional service for registered letter category per Export-Import project #469 
            */
            execSqliteCommand(@"update [sclsSzolgValtozat] 
                                set [sValKSzolgok] = 'K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_EKE,K_ENY,K_IDO,K_MSZ,K_ORZ,K_RLC,K_SKZ,K_TEP,K_TER,K_TEV,K_TOR,K_PSZ,K_LEH,K_IDA,K_ANT,K_EXT,K_FNK,K_KNY,K_CSE' 
                                where [sValtozatId] = 'V_UZL_1'");

            // V_UZL_2 gets exactly the same 24-code list as V_UZL_1, which ends with K_CSE.
            execSqliteCommand(@"update [sclsSzolgValtozat] 
                                set [sValKSzolgok] = 'K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_EKE,K_ENY,K_IDO,K_MSZ,K_ORZ,K_RLC,K_SKZ,K_TEP,K_TER,K_TEV,K_TOR,K_PSZ,K_LEH,K_IDA,K_ANT,K_EXT,K_FNK,K_KNY,K_CSE' 
                                where [sValtozatId] = 'V_UZL_2'");

            // After this delete, none of the exclusion lists rewritten below names K_DU. In the
            // lists written by Migracio_8_15_2_9, K_DU appeared under both K_EKE and K_INV.
            execSqliteCommand(@"delete from [sclsKulonSzolg] 
                                where [sSzolgCsopKod] = 'A_175' 
                                    and [sKSzolgId] = 'K_DU'");

            execSqliteCommand(@"update [sclsKulonSzolg] 
                                set [sKizartKSzolgok] = 'K_AAT,K_ALA,K_SKZ,K_INV,K_MSZ,K_CSE,K_IDO,K_FNK,K_IDA' 
                                where [sSzolgCsopKod] = 'A_175' 
                                    and [sKSzolgId] = 'K_AAA'");

            execSqliteCommand(@"update [sclsKulonSzolg] 
                                set [sKizartKSzolgok] = 'K_TER,K_MSZ,K_EXT,K_INV,K_CSE,K_IDO,K_FNK,K_IDA' 
                                where [sSzolgCsopKod] = 'A_175' 
                                    and [sKSzolgId] = 'K_EKE'");

            execSqliteCommand(@"update [sclsKulonSzolg] 
                                set [sKizartKSzolgok] = 'K_TER,K_EKE,K_INV,K_CSE,K_IDO,K_MSZ,K_IDA,K_FNK' 
                                where [sSzolgCsopKod] = 'A_175' 
                                    and [sKSzolgId] = 'K_EXT'");

            execSqliteCommand(@"update [sclsKulonSzolg] 
                                set [sKizartKSzolgok] = 'K_MSZ,K_INV,K_EXT,K_EKE,K_AAA,K_RLC,K_FNK' 
                                where [sSzolgCsopKod] = 'A_175' 
                                    and [sKSzolgId] = 'K_IDA'");

            // Compared with the list Migracio_8_15_2_9 wrote, K_INV drops K_ESZ, K_DU, K_ZSK and
            // K_KNY and gains K_CSE and K_IDO. Every other A_175 row updated in this method lists
            // K_INV, and K_INV lists each of them back.
            execSqliteCommand(@"update [sclsKulonSzolg] 
                                set [sKizartKSzolgok] = 'K_TEV,K_SKZ,K_AAA,K_UVT,K_MSZ,K_ALA,K_BER,K_AAT,K_DOK,K_LEH,K_RLC,K_IDA,K_EKE,K_EXT,K_PSZ,K_FNK,K_CSE,K_IDO' 
                                where [sSzolgCsopKod] = 'A_175' 
                                    and [sKSzolgId] = 'K_INV'");

            execSqliteCommand(@"update [sclsKulonSzolg] 
                                set [sKizartKSzolgok] = 'K_MSZ,K_INV,K_CSE,K_IDO,K_FNK,K_IDA' 
                                where [sSzolgCsopKod] = 'A_175' 
                                and [sKSzolgId] = 'K_RLC'");

            execSqliteCommand(@"update [sclsKulonSzolg] 
                                set [sKizartKSzolgok] = 'K_IDA,K_INV,K_EKE,K_AAA,K_RLC,K_FNK,K_EXT' 
                                where [sSzolgCsopKod] = 'A_175' 
                                    and [sKSzolgId] = 'K_MSZ'");
            return "";

        }
    }
}
