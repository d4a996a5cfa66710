using System.Data.SQLite;

namespace SetupHelper
{
    /// <summary>
    /// 8.15.3.2-es migráció
    /// </summary>
    internal class Migracio_8_15_3_2 : Migracio
    {
        public Migracio_8_15_3_2(string globalDbFilePath)
            : base(globalDbFilePath)
        {
        }

        public override string CelVerzio => "8.15.3.2";

        protected override string Migralj()
        {
            try { execSqliteCommand("CREATE TABLE [Orszagok] ([objectname] VARCHAR (100) PRIMARY KEY, [sOrszId] VARCHAR (20), [sNev] VARCHAR (100), [sLevVszlt] VARCHAR (10), [sCsomVszlt] VARCHAR (10), [sEMSVszlt] VARCHAR (10), [sFaxVszlt] VARCHAR (10), [sTavVszlt] VARCHAR (10), [sHivoKod] VARCHAR (10), [bShengeni] BOOLEAN, [sNevA] VARCHAR (100))"); } catch { }
            try { execSqliteCommand("CREATE TABLE [Valutak] ([objectname] VARCHAR (100) PRIMARY KEY, [sValutanemId] VARCHAR (30), [sNev] VARCHAR (100), [sTipus] VARCHAR (10), [sJel] VARCHAR (10))"); } catch { }
            try { execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_UVT,K_ENY,K_LEZ,K_PSZ,K_TEV,K_TOR,K_TER,K_VNY,K_POT,K_VER' WHERE sValtozatId='V_CSG_1'"); } catch { }
            try { execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_ENY,K_LEZ,K_PSZ,K_TEV,K_TOR,K_TER' WHERE sValtozatId='V_CSG_2'"); } catch { }
            // Whether this insert succeeds or throws, the next line rewrites the sValKSzolgok list
            // of V_EUP_2. If that row exists, its list ends as the inserted list with K_VER
            // appended.
            try { execSqliteCommand("INSERT INTO sclsSzolgValtozat(sValtozatId,sNev,sSzolg,sAlapKSzolg,bFpAdatrogz,bGpAdatrogz,bKezbAdatrogz,sValKSzolgok,iSorrend) VALUES('V_EUP_2','Európa+ csomag','A_123_EUP','K_ENY',1,1,1,'K_UVT,K_LEZ,K_EFF,K_VNY,K_POT',40)"); } catch { }
            try { execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_UVT,K_LEZ,K_EFF,K_VNY,K_POT,K_VER' WHERE sValtozatId='V_EUP_2'"); } catch { }

            try { execSqliteCommand("UPDATE sclsSzolgaltatas SET iKezelesiMod=2 WHERE sSzolgId='A_123_EUP'"); } catch { }
            return "";
        }
    }
}
