using System;
using System.Text;

namespace SetupHelper
{
    class Migracio_8_15_2_1 : Migracio
    {
        public Migracio_8_15_2_1(String globalDbFilePath) : base(globalDbFilePath) { }

        public override string CelVerzio
        {
            get
            {
                return "8.15.2.1";
            }
        }
        protected override string Migralj()
        {
            //create hulladek tabla 
            try
            {
                // Built with the StringBuilder WriteLine extension, one column definition per
                // line.
                var query = new StringBuilder();
                query.WriteLine(@"CREATE TABLE IF NOT EXISTS Hulladekok ( ");
                query.WriteLine(@"    objectname VARCHAR( 100 )  PRIMARY KEY,");
                query.WriteLine(@"    ewckod     VARCHAR( 100 ),");
                query.WriteLine(@"    megnevezes VARCHAR( 500 ),");
                query.WriteLine(@"    rovidnev   VARCHAR( 100 ) ");
                query.WriteLine(@");");
                execSqliteCommand(query.ToString());
            }
            catch
            {
                
            }
            try
            {
                // The NOT LIKE test keeps the append from repeating: 'K_EKE,K_TER' becomes
                // 'K_EKE,K_TER,K_HUL' once, and a second run finds ',K_HUL' and matches no row.
                execSqliteCommand("update sclsSzolgValtozat set sValKSzolgok = sValKSzolgok || ',K_HUL' where  sValtozatId = 'V_UZL_3' and sValKSzolgok not like '%,K_HUL%'");
            }
            catch
            {
                
            }
            try
            {
                // INSERT ... SELECT with WHERE NOT EXISTS adds the row only when none with
                // sKSzolgKod HUL, group A_175 and id K_HUL is present.
                execSqliteCommand("INSERT INTO sclsKulonszolg (sKSzolgKod, sSzolgCsopKod, sKSzolgId, sNev, sAFAId, sAlapKSzolg, sKizartKSzolgok, sCsereKSzolgok, sTartKszolgok, iKezelesiMod, sErtRelacio, sRovKod, sGombNev, sCimDijKisero, bIsExtra, sImportKod)" +
                    "SELECT 'HUL' AS sKSzolgKod, 'A_175' AS sSzolgCsopKod, 'K_HUL' AS sKSzolgId, 'Hulladékszállítás' AS sNev, '' AS sAFAId, '' AS sAlapKSzolg, '' AS sKizartKSzolgok, '' AS sCsereKSzolgok, '' AS sTartKszolgok, 0 AS iKezelesiMod, 'B' AS sErtRelacio, 'W' AS sRovKod, 'HulladékSz.' AS sGombNev, 0 AS sCimDijKisero, 0 AS bIsExtra, '' as sImportKod" +
                    " WHERE NOT EXISTS (    SELECT 1 FROM sclsKulonszolg     WHERE sKSzolgKod = 'HUL' AND sSzolgCsopKod = 'A_175' AND sKSzolgId = 'K_HUL' );");
            }
            catch (Exception ex)
            {

            }

            return string.Empty;
        }
    }
}
