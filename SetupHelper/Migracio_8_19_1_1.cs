using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_19_1_1 : Migracio
    {
        public Migracio_8_19_1_1(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio => "8.19.1.1";


        protected override string Migralj()
        {
            //fuvarlevélen UZL page 1 esetén két szolg jelenjen meg oldalon az előjegyzés és a meghűt jelölésnek
            execSqliteCommand(@"update sclsSzolgValtozat 
                                set sValKSzolgok = 'K_ENY,K_ORZ,K_TEP,K_TER,K_TOR,K_ANT,K_HUL,K_CSA' 
                                where sSzolg = 'A_175_UZL' and sValtozatId = 'V_UZL_3'");

            // tiltások igényelhető időpont
            execSqliteCommand(@"update sclsKulonszolg 
                                set sKizartKSzolgok = 'K_INV,K_FNK,K_AAA,K_EKE,K_EXT,K_RLC' 
                                where sSzolgCsopKod = 'A_175' and sKSzolgId = 'K_IDO'");

            // Kezelési intervallum FNK,EKE,EXT,RLC,IDA
            execSqliteCommand(@"update sclsKulonszolg 
                                set sKizartKSzolgok = 'K_TEV,K_SKZ,K_AAA,K_UVT,K_DU,K_MSZ,K_ALA,K_BER,K_AAT,K_DOK,K_LEH,K_RLC,K_IDA,K_EKE,K_EXT,K_PSZ,K_FNK,K_CSE,K_IDO' 
                                where sSzolgCsopKod = 'A_175' and sKSzolgId = 'K_INV'");

            // Fogadás helyben,EXT,EKE,RLC,AAA,INV
            execSqliteCommand(@"update sclsKulonszolg
                                set sKizartKSzolgok = 'K_MSZ,K_INV,K_IDO,K_EXT,K_EKE,K_AAA,K_RLC'
                                where sSzolgCsopKod = 'A_175' and sKSzolgId = 'K_FNK'");

            execSqliteCommand(@"update sclsKulonszolg
                                set sKizartKSzolgok = 'K_AAT,K_ALA,K_SKZ,K_INV,K_DU,K_MSZ,K_CSE,K_IDO,K_FNK,K_IDA'
                                where sSzolgCsopKod = 'A_175' and sKSzolgId = 'K_AAA'");

            // K_EKE now excludes K_IDO, K_FNK and K_IDA, which mirrors those entries listing K_EKE
            // in their own rows.
            execSqliteCommand(@"update sclsKulonszolg
                                set sKizartKSzolgok = 'K_TER,K_DU,K_MSZ,K_EXT,K_INV,K_CSE,K_IDO,K_FNK,K_IDA'
                                where sSzolgCsopKod = 'A_175' and sKSzolgId = 'K_EKE'");

            // K_EXT and K_EKE exclude each other, and both exclude K_TER, K_INV and K_CSE.
            execSqliteCommand(@"update sclsKulonszolg
                                set sKizartKSzolgok = 'K_TER,K_EKE,K_INV,K_CSE,K_IDO,K_DU,K_MSZ,K_IDA,K_FNK'
                                where sSzolgCsopKod = 'A_175' and sKSzolgId = 'K_EXT'");

            // K_RLC's list is shorter than its neighbours'. It excludes K_IDA, and the K_IDA row
            // below lists K_RLC back.
            execSqliteCommand(@"update sclsKulonszolg
                                set sKizartKSzolgok = 'K_DU,K_MSZ,K_INV,K_CSE,K_IDO,K_FNK,K_IDA'
                                where sSzolgCsopKod = 'A_175' and sKSzolgId = 'K_RLC'");

            // K_IDA now excludes K_EXT, K_EKE, K_AAA and K_RLC, each of which lists K_IDA in
            // return. K_FNK excludes K_IDA, but K_IDA does not list K_FNK here, and the pair
            // becomes mutual only in 8.19.4.1.
            execSqliteCommand(@"update sclsKulonszolg
                                set sKizartKSzolgok = 'K_DU,K_MSZ,K_INV,K_EXT,K_EKE,K_AAA,K_RLC'
                                where sSzolgCsopKod = 'A_175' and sKSzolgId = 'K_IDA'");

            execSqliteCommand(@"update sclsKulonszolg
                                set sKizartKSzolgok = 'K_DU,K_IDA,K_INV,K_EKE,K_AAA,K_RLC,K_FNK,K_EXT'
                                where sSzolgCsopKod = 'A_175' and sKSzolgId = 'K_MSZ'");


            // K_DU adds K_EXT, which makes the same five-way block with K_MSZ, K_IDA, K_EKE and
            // K_AAA.
            execSqliteCommand(@"update sclsKulonszolg
                                set sKizartKSzolgok = 'K_MSZ,K_IDA,K_INV,K_EKE,K_AAA,K_RLC,K_EXT'
                                where sSzolgCsopKod = 'A_175' and sKSzolgId = 'K_DU'");


            //bo beolóvás jelzők
            execSqliteCommand(@"insert into sclsBOFelsorolasok(sLista, sKod, sNev, sRovNev, sParam)
                                values
                                ('SAP_FELAR', 'ZTOR', 'Törékeny', '', ''),
                                ('SAP_FELAR', 'ZTER', 'Terjedelmes', '', ''),
                                ('SAP_FELAR', 'ZTOB', 'Szallítmány', '', ''),
                                ('SAP_FELAR', 'ZTO1', 'Törékeny', '', ''),
                                ('SAP_FELAR', 'ZEGY', 'Egyedi kezelés', '', ''),
                                ('SAP_FELAR', 'ZCIM', 'Portó', '', '')");

            // The empty string is returned after the six-row insert above. That insert has no
            // conflict clause, so running it again tries to add the rows a second time.
            return "";
        }
    }
}
