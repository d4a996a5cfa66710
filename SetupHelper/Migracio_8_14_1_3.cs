namespace SetupHelper
{
    internal class Migracio_8_14_1_3 : Migracio
    {
        public Migracio_8_14_1_3(string globalDbFilePath) : base(globalDbFilePath)
        {
        }

        public override string CelVerzio => "8.14.1.3";

        protected override string Migralj()
        {
            // Every variant list gets K_ANT, and the V_UZL lists also get K_FNK; these are the
            // codes whose sclsKulonSzolg rows are ensured below. V_UZL_2 differs from V_UZL_1 only
            // by lacking K_ZSK.
            base.execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok='K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_DU,K_EFC,K_EFF,K_EKE,K_ENY,K_ESZ,K_IDO,K_MSZ,K_ORZ,K_RLC,K_SKZ,K_TEP,K_TER,K_TEV,K_TOR,K_ZSK,K_PSZ,K_LEH,K_IDA,K_ANT,K_FNK' where sValtozatId = 'V_UZL_1'");
            base.execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok='K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_DU,K_EFC,K_EFF,K_EKE,K_ENY,K_ESZ,K_IDO,K_MSZ,K_ORZ,K_RLC,K_SKZ,K_TEP,K_TER,K_TEV,K_TOR,K_PSZ,K_LEH,K_IDA,K_ANT,K_FNK' where sValtozatId = 'V_UZL_2'");
            base.execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok='K_EFC,K_EKE,K_ENY,K_IDO,K_ORZ,K_RLC,K_TEP,K_TER,K_TOR,K_PSZ,K_IDA,K_ANT,K_FNK' where sValtozatId = 'V_UZL_3'");
            base.execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok='K_EFC,K_EFF,K_ORZ,K_ENY,K_TEP,K_LEZ,K_TOR,K_BER,K_IDO,K_ANT' where sValtozatId = 'V_NET_1'");
            base.execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok='K_EFC,K_EFF,K_ORZ,K_ENY,K_TEP,K_LEZ,K_TOR,K_BER,K_IDO,K_ANT' where sValtozatId = 'V_NET_2'");
            // V_NET_3 to V_NET_5 hold the V_NET_1 list plus K_PRE.
            base.execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok='K_EFC,K_EFF,K_ORZ,K_ENY,K_TEP,K_LEZ,K_TOR,K_BER,K_IDO,K_PRE,K_ANT' where sValtozatId = 'V_NET_3'");
            base.execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok='K_EFC,K_EFF,K_ORZ,K_ENY,K_TEP,K_LEZ,K_TOR,K_BER,K_IDO,K_PRE,K_ANT' where sValtozatId = 'V_NET_4'");
            base.execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok='K_EFC,K_EFF,K_ORZ,K_ENY,K_TEP,K_LEZ,K_TOR,K_BER,K_IDO,K_PRE,K_ANT' where sValtozatId = 'V_NET_5'");

            // A null result from the scalar query is taken to mean no matching row, which leads to
            // the insert. Any other value means the row exists.
            if (base.execSqliteScalar("select * from sclsKulonSzolg where sSzolgCsopKod = 'A_175' and sKSzolgId='K_ANT'") == null)
            {
                // The new row excludes nothing. When the row already exists, only its
                // sKizartKSzolgok is cleared, so other columns such as sNev keep their current
                // values.
                base.execSqliteCommand("insert into sclsKulonSzolg(sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) values ('K_ANT','A_175','Aznap nem továbbítható','ANT','','','',0,'B','X','Aznap nem tov.','','','0',0,'')");
            }
            else
            { 
                base.execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_ANT'");
            }

            // Same check for group A_176, with identical column values.
            if (base.execSqliteScalar("select * from sclsKulonSzolg where sSzolgCsopKod = 'A_176' and sKSzolgId='K_ANT'") == null)
            {
                base.execSqliteCommand("insert into sclsKulonSzolg (sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) values ('K_ANT','A_176','Aznap nem továbbítható','ANT','','','',0,'B','X','Aznap nem tov.','','','0',0,'')");
            }
            else
            { 
                base.execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='' where sSzolgCsopKod = 'A_176' and sKSzolgId='K_ANT'");
            }

            if (base.execSqliteScalar("select * from sclsKulonSzolg where sSzolgCsopKod = 'A_175' and sKSzolgId='K_FNK'") == null)
            {
                // K_FNK starts out excluding K_IDO and K_MSZ. The updates at the end add K_FNK to
                // those two rows, so the exclusion is listed on both sides.
                base.execSqliteCommand("insert into sclsKulonSzolg (sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) values ('K_FNK','A_175','Fix napon történő első kézbesítés','FNK','','','K_IDO,K_MSZ',0,'B','Y','Fix napi kezb.','','','S',0,'')");
            }
            else
            { 
                base.execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_IDO,K_MSZ' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_FNK'");
            }

            if (base.execSqliteScalar("select * from sclsKulonSzolg where sSzolgCsopKod = 'A_176_NKP' and sKSzolgId='K_PRE'") == null)
            {
                // K_PRE is created only under group A_176_NKP, not under A_175 or A_176.
                base.execSqliteCommand("insert into sclsKulonSzolg (sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) values ('K_PRE','A_176_NKP','Prepaid címke','PRE','','','',0,'B','D','Prepaid címke','','','0',0,'')");
            }
            else
            { 
                base.execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='' where sSzolgCsopKod = 'A_176_NKP' and sKSzolgId='K_PRE'");
            }

            // Migracio_7_14_1_1 writes sclsKulonszolg, but SQLite ignores case in table names, so
            // both write the same table. Unlike the list written there, K_RLC now excludes K_INV
            // instead of K_EKE. K_INV below adds K_RLC, keeping that pair mutual.
            base.execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_DU,K_MSZ,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_RLC'");
            base.execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_EFF,K_TEV,K_SKZ,K_ESZ,K_AAA,K_UVT,K_DU,K_MSZ,K_ALA,K_ZSK,K_BER,K_AAT,K_DOK,K_LEH,K_RLC' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_INV'");
            base.execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_FNK' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_IDO'");
            // K_EKE no longer lists K_RLC, which matches K_RLC above dropping K_EKE.
            base.execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_TER,K_DU,K_MSZ' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_EKE'");
            base.execSqliteCommand("update sclsKulonSzolg set sKizartKSzolgok='K_ESZ,K_DU,K_ZSK,K_IDA,K_INV,K_EKE,K_AAA,K_RLC,K_FNK' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_MSZ'");
            return "";
        }
    }
}
