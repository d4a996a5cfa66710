using System;
using System.Linq;

namespace SetupHelper
{
    class Migracio_8_15_1_1 : Migracio
    {
        public Migracio_8_15_1_1(String globalDbFilePath) : base(globalDbFilePath) { }

        public override string CelVerzio
        {
            get
            {
                return "8.15.1.1";
            }
        }
        protected override string Migralj()
        {
            try
            {
                // Fails, and the failure is ignored, when Idoablakok already exists, since the
                // statement has no IF NOT EXISTS.
                execSqliteCommand("CREATE TABLE Idoablakok (objectname NVARCHAR(100) PRIMARY KEY,intervallum NVARCHAR(100),soronkkezb NVARCHAR(100),oraszam NVARCHAR(100))");
            }
            catch (Exception ex)
            {

            }            
            // The rebuild must run in this order: the rename frees the name irszam, the new table
            // is created with NOCASE text columns and an autoincrement Id, the rows are copied
            // over, and then the old table is dropped.
            try
            {
                execSqliteCommand("ALTER TABLE irszam rename to irszam_old");
            }
            catch (Exception ex)
            {

            }
            try
            {
                execSqliteCommand("CREATE TABLE irszam (telepules NVARCHAR( 64 )  COLLATE NOCASE,irsz      NVARCHAR( 16 )  COLLATE NOCASE,szolg     NVARCHAR( 255 )  COLLATE NOCASE,Id        INTEGER         PRIMARY KEY AUTOINCREMENT NOT NULL )");
            }
            catch (Exception ex)
            {

            }
            try
            {
                // SELECT * maps columns by position, so irszam_old must have four columns in the
                // order telepules, irsz, szolg, Id.
                execSqliteCommand("INSERT INTO irszam SELECT * FROM irszam_old");
            }
            catch (Exception ex)
            {

            }
            try
            {
                execSqliteCommand("DROP TABLE irszam_old");
            }
            catch (Exception ex)
            {

            }
           
            try
            {
                // Indexes the rebuilt table on irsz and then telepules, both descending.
                execSqliteCommand("CREATE INDEX irszam_irszam_idx ON irszam ( irsz      DESC,telepules DESC )");
            }
            catch (Exception ex)
            {

            }

            // Inserts K_KNY rows for groups A_175 and A_176 and a K_EXT row for A_175. It rewrites
            // sKizartKSzolgok or sCimDijKisero on several A_175 rows, deletes K_EFF and K_EFC from
            // both groups, and replaces sValKSzolgok of V_UZL_1 to V_UZL_3 and V_NET_1 to V_NET_5.
            // The updates and deletes set whole values, so running them again leaves the same
            // rows.
            string[] queries = {"insert into sclsKulonSzolg(sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) values ('K_KNY','A_175','K\u00f6nny\u00edtett k\u00e9zbes\u00edt\u00e9s','KNY','','','',0,'B','K','K\u00f6nny\u00edtett k\u00e9zb.','','','S',0,'')"
                ,"insert into sclsKulonSzolg(sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) values ('K_KNY','A_176','K\u00f6nny\u00edtett k\u00e9zbes\u00edt\u00e9s','KNY','','','',0,'B','K','K\u00f6nny\u00edtett k\u00e9zb.','','','S',0,'')"
                ,"insert into sclsKulonSzolg(sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) values ('K_EXT','A_175','Extra kezel\u00e9s','EXT','','','K_TER,K_EKE',0,'B','C','Extra kezel\u00e9s','','','1',0,'')"
                ,"update sclsKulonSzolg set sKizartKSzolgok='K_TER,K_DU,K_MSZ,K_EXT' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_EKE'"
                ,"update sclsKulonSzolg set sKizartKSzolgok='K_TEV,K_SKZ,K_ESZ,K_AAA,K_UVT,K_DU,K_MSZ,K_ALA,K_ZSK,K_BER,K_AAT,K_DOK,K_LEH,K_RLC,K_IDA' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_INV'"
                ,"update sclsKulonSzolg set sCimDijKisero='S' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_LEH'"
                ,"update sclsKulonSzolg set sKizartKSzolgok='K_EKE,K_EXT' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_TER'"
                ,"update sclsKulonSzolg set sKizartKSzolgok='K_DU,K_ESZ,K_MSZ,K_INV' where sSzolgCsopKod = 'A_175' and sKSzolgId='K_IDA'"
                ,"delete from sclsKulonSzolg where sSzolgCsopKod = 'A_175' and sKSzolgId='K_EFF'"
                ,"delete from sclsKulonSzolg where sSzolgCsopKod = 'A_175' and sKSzolgId='K_EFC'"
                ,"delete from sclsKulonSzolg where sSzolgCsopKod = 'A_176' and sKSzolgId='K_EFF'"
                ,"delete from sclsKulonSzolg where sSzolgCsopKod = 'A_176' and sKSzolgId='K_EFC'"
                ,"update sclsSzolgValtozat set sValKSzolgok='K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_DU,K_EKE,K_ENY,K_ESZ,K_IDO,K_MSZ,K_ORZ,K_RLC,K_SKZ,K_TEP,K_TER,K_TEV,K_TOR,K_ZSK,K_PSZ,K_LEH,K_IDA,K_ANT,K_EXT,K_FNK,K_KNY' where sValtozatId = 'V_UZL_1'"
                ,"update sclsSzolgValtozat set sValKSzolgok='K_AAA,K_AAT,K_ALA,K_BER,K_DOK,K_DU,K_EKE,K_ENY,K_ESZ,K_IDO,K_MSZ,K_ORZ,K_RLC,K_SKZ,K_TEP,K_TER,K_TEV,K_TOR,K_PSZ,K_LEH,K_IDA,K_ANT,K_EXT,K_FNK,K_KNY' where sValtozatId = 'V_UZL_2'"
                ,"update sclsSzolgValtozat set sValKSzolgok='K_EKE,K_ENY,K_IDO,K_ORZ,K_RLC,K_TEP,K_TER,K_TOR,K_PSZ,K_IDA,K_ANT,K_EXT,K_FNK,K_KNY' where sValtozatId = 'V_UZL_3'"
                ,"update sclsSzolgValtozat set sValKSzolgok='K_ORZ,K_ENY,K_TEP,K_LEZ,K_TOR,K_BER,K_IDO,K_ANT,K_KNY' where sValtozatId = 'V_NET_1'"
                ,"update sclsSzolgValtozat set sValKSzolgok='K_ORZ,K_ENY,K_TEP,K_LEZ,K_TOR,K_BER,K_IDO,K_ANT,K_KNY' where sValtozatId = 'V_NET_2'"
                ,"update sclsSzolgValtozat set sValKSzolgok='K_ORZ,K_ENY,K_TEP,K_LEZ,K_TOR,K_BER,K_IDO,K_PRE,K_ANT,K_KNY' where sValtozatId = 'V_NET_3'"
                ,"update sclsSzolgValtozat set sValKSzolgok='K_ORZ,K_ENY,K_TEP,K_LEZ,K_TOR,K_BER,K_IDO,K_PRE,K_ANT,K_KNY' where sValtozatId = 'V_NET_4'"
                ,"update sclsSzolgValtozat set sValKSzolgok='K_ORZ,K_ENY,K_TEP,K_LEZ,K_TOR,K_BER,K_IDO,K_PRE,K_ANT,K_KNY' where sValtozatId = 'V_NET_5'"
                };

            foreach (var query in queries)
            {
                try
                {
                    execSqliteCommand(query);
                }
                catch (Exception)
                {

                }
            }


            return "";
        }
    }
}
