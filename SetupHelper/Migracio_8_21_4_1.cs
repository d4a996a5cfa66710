/*
 * Brings the global SQLite database to version 8.21.4.1. It deletes K_UVT from groups A_121 and
 * A_122 and rewrites three service-variant lists. The table is spelled sclsKulonszolg here, but
 * SQLite matches names case-insensitively, so this is the same sclsKulonSzolg table the other
 * migrations use.
 */
using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_21_4_1 : Migracio
    {
        public Migracio_8_21_4_1(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio { get { return "8.21.4.1";  } }
        protected override string Migralj()
        {
            // remove additional service K_UVT for Att & Reskatt bilateral letter/package
            execSqliteCommand(@"DELETE FROM [sclsKulonszolg] 
                                WHERE [sSzolgCsopKod] = 'A_121' 
                                    AND [sKSzolgId]='K_UVT'");

            execSqliteCommand(@"DELETE FROM [sclsKulonszolg] 
                                WHERE [sSzolgCsopKod] = 'A_122' 
                                    AND [sKSzolgId]='K_UVT'");

            /* Motorpluzs Příority Service (8.21.4.1) 
            */ 

            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                SET [sValKSzolgok] = 'K_ENY,K_LEZ,K_PSZ,K_TEV,K_TER,K_VNY,K_POT' 
                WHERE [sValtozatId] = 'V_CSE_1'");

            // V_CSE_1 and V_CSG_1 get the list Migracio_8_20_4_1 wrote for them, minus K_UVT, in
            // line with the K_UVT rows deleted above.
            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                SET [sValKSzolgok] = 'K_ENY,K_LEZ,K_PSZ,K_TEV,K_TER,K_VNY,K_POT' 
                WHERE [sValtozatId] = 'V_CSG_1'");
            
            // V_CSG_2 also has its sAlapKSzolg cleared to an empty string and gets a five-code
            // list that leaves out K_VNY and K_POT.
            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                                    SET [sAlapKSzolg] = '',
                                        [sValKSzolgok] = 'K_ENY,K_LEZ,K_PSZ,K_TEV,K_TER' 
                                    WHERE [sValtozatId] = 'V_CSG_2'");
            return "";
        }
    }
}
