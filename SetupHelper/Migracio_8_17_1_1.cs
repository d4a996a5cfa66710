/*
 * Adds two extra services, K_CSE and K_CSA, to service group A_175 and wires them into the
 * existing rules, as the migration step with target version 8.17.1.1. Migralj runs plain SQL
 * through execSqliteCommand in this order: two inserts into sclsKulonSzolg, then eight rewrites of
 * exclusion lists, then three rewrites of the services allowed per variant in sclsSzolgValtozat.
 */
namespace SetupHelper
{
    class Migracio_8_17_1_1 : Migracio
    {
        public Migracio_8_17_1_1(string globalDbFilePath)
            : base(globalDbFilePath)
        {
        }

        public override string CelVerzio
        {
            get
            {
                return "8.17.1.1";
            }
        }

        protected override string Migralj()
        {

            // K_CSE lists eight services it cannot be combined with (K_ESZ, K_ZSK, K_EKE, K_AAA,
            // K_RLC, K_EXT, K_INV, K_BER). Each of those eight gets K_CSE added to its own list
            // below, so the exclusion holds in both directions.
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) values ('K_CSE','A_175','Cserecsomag','CSE','','','K_ESZ,K_ZSK,K_EKE,K_AAA,K_RLC,K_EXT,K_INV,K_BER',0,'B','Y','Cserecsomag','','','',0,'')");
            // K_CSA has an empty exclusion list and, unlike K_CSE, appears in no exclusion update
            // below.
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) values ('K_CSA','A_175','Alapcsomag','CSA','','','',0,'B','Y','Alapcsomag','','','',0,'')");

            // Each update replaces the whole comma-separated list rather than appending, so the
            // full list plus K_CSE is written out. Changing one of these lines means restating
            // every entry, not just the new one.
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_MSZ,K_DU,K_IDA,K_INV,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_ESZ'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_MSZ,K_SKZ,K_TEV,K_UVT,K_INV,K_DU,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_ZSK'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_TER,K_DU,K_MSZ,K_EXT,K_INV,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_EKE'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_AAT,K_ALA,K_SKZ,K_ZSK,K_INV,K_DU,K_MSZ,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_AAA'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_DU,K_MSZ,K_INV,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_RLC'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_TER,K_EKE,K_INV,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_EXT'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_TEV,K_SKZ,K_ESZ,K_AAA,K_UVT,K_DU,K_MSZ,K_ALA,K_ZSK,K_BER,K_AAT,K_DOK,K_LEH,K_RLC,K_IDA,K_EKE,K_EXT,K_PSZ,K_FNK,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_INV'");
            execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_ZSK,K_LEH,K_PSZ,K_INV,K_CSE' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_BER'");


            // The allowed list for V_UZL_1 is rewritten in full with K_CSE at the end.
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_DU,K_EKE,K_ENY,K_ESZ,K_IDO,K_MSZ,K_ORZ,K_RLC,K_SKZ,K_TEP,K_TER,K_TEV,K_TOR,K_ZSK,K_PSZ,K_LEH,K_IDA,K_ANT,K_EXT,K_FNK,K_KNY,K_CSE' WHERE sValtozatId='V_UZL_1'");
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_DU,K_EKE,K_ENY,K_ESZ,K_IDO,K_MSZ,K_ORZ,K_RLC,K_SKZ,K_TEP,K_TER,K_TEV,K_TOR,K_PSZ,K_LEH,K_IDA,K_ANT,K_EXT,K_FNK,K_KNY,K_CSE' WHERE sValtozatId='V_UZL_2'");
            // V_UZL_3 is set to a shorter list that holds K_CSA but not K_CSE, while V_UZL_1 and
            // V_UZL_2 hold K_CSE but not K_CSA.
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_ENY,K_IDO,K_ORZ,K_TEP,K_TER,K_TOR,K_ANT,K_HUL,K_CSA' WHERE sValtozatId='V_UZL_3'");

            return "";
        }

    }
}
