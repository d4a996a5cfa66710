using System.Data.SQLite;

namespace SetupHelper
{
    /// <summary>
    /// 8.15.5.0-es migráció
    /// </summary>
    internal class Migracio_8_15_5_0 : Migracio
    {
        public Migracio_8_15_5_0(string globalDbFilePath)
            : base(globalDbFilePath)
        {
        }

        public override string CelVerzio => "8.15.5.0";

        protected override string Migralj()
        {
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_UVT,K_ENY,K_LEZ,K_PSZ,K_TEV,K_TOR,K_TER,K_VNY,K_POT,K_VER' WHERE sValtozatId='V_CSE_1'");
            // Writes the same V_CSG_1 list that Migracio_8_15_3_2 sets, so running it after that
            // migration leaves the value unchanged.
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_UVT,K_ENY,K_LEZ,K_PSZ,K_TEV,K_TOR,K_TER,K_VNY,K_POT,K_VER' WHERE sValtozatId='V_CSG_1'");
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_UVT,K_ENY,K_LEZ,K_TEV,K_ETV,K_TOR,K_BER,K_VNY,K_POT,K_PSZ,K_EFF,K_TEP,K_KRF,K_VER' WHERE sValtozatId='V_EMS_1'");
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_UVT,K_ENY,K_LEZ,K_EFF,K_VNY,K_POT,K_VER' WHERE sValtozatId='V_EUP_1'");
            execSqliteCommand("UPDATE sclsSzolgValtozat SET sValKSzolgok='K_UVT,K_LEZ,K_EFF,K_VNY,K_POT,K_VER' WHERE sValtozatId='V_EUP_2'");
            // The two inserted rows share sKSzolgId K_VER and differ only in sSzolgCsopKod, A_12
            // here and A_13 below.
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) " +
                "values ('K_VER','A_12','Vámérték','VER','','','',0,'K','R','Vámérték','','','',0,'')");
            execSqliteCommand("insert into sclsKulonSzolg(sKSzolgId,sSzolgCsopKod,sNev,sKSzolgKod,sAFAId,sAlapKSzolg,sKizartKSzolgok,iKezelesiMod,sErtRelacio,sRovKod,sGombNev,sCsereKSzolgok,sTartKSzolgok,sCimDijKisero,bIsExtra,sImportKod) " +
                "values ('K_VER','A_13','Vámérték','VER','','','',0,'K','R','Vámérték','','','',0,'')");
            return "";
        }
    }
}
