/*
 * Brings the global SQLite database to version 8.20.4.1. It rewrites code lists and relation flags
 * of service variants and additional services, deletes retired additional-service rows and
 * type-to-service mappings, and renames a product and several variants. Finally it creates and
 * fills a Valasztasok lookup table. All statements run in order through execSqliteCommand, and
 * only the table creation and its inserts sit inside the try block, so an exception there does not
 * reach the caller. Migralj returns an empty string once everything has been attempted.
 */
using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_20_4_1 : Migracio
    {
        public Migracio_8_20_4_1(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio { get { return "8.20.4.1";  } }

        protected override string Migralj()
        {
            /* 
            *  related to 8.20.3.0 additional service news per Export-Import project #469 
           * 7/12/2021 related to Export-Import project #484
            *  2/1/2022 related to Export project #490
            */

            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                                SET [sValKszolgok] = 'K_UVT,K_ENY,K_LEZ,K_PSZ,K_TEV,K_TER,K_VNY,K_POT' 
                                WHERE [sValtozatId] = 'V_CSE_1'");

            // V_CSE_1 (set just above) and V_CSG_1 receive the same eight-code list. The column is
            // written sValKszolgok here, and SQLite matches identifiers case-insensitively, so
            // this is the same sValKSzolgok column other migrations use.
            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                                SET [sValKszolgok] = 'K_UVT,K_ENY,K_LEZ,K_PSZ,K_TEV,K_TER,K_VNY,K_POT' 
                                WHERE [sValtozatId] = 'V_CSG_1'");

            // Each of these updates replaces the stored string outright, so any code not written
            // here is no longer in that variant's list.
            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                                SET [sValKszolgok] = 'K_ENY,K_LEZ,K_VNY,K_POT,K_PSZ,K_TEP' 
                                WHERE [sValtozatId] = 'V_EMS_1'");

            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                                SET [sValKszolgok] = 'K_ENY,K_LEZ,K_VNY,K_POT' 
                                WHERE [sValtozatId] = 'V_EUP_1'");

            // V_EUP_2 ends up as V_EUP_1's list without K_ENY. Migracio_8_25_3_2 rewrites this row
            // again, adding K_ENY back and clearing sAlapKSzolg.
            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                                SET [sValKszolgok] = 'K_LEZ,K_VNY,K_POT' 
                                WHERE [sValtozatId] = 'V_EUP_2'");

            // These two deletes match on sKSzolgKod rather than sKSzolgId, so every row coded VER
            // in groups A_12 and A_13 is removed, whatever its id.
            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg] 
                                WHERE [sKSzolgKod] = 'VER' 
                                    AND [sSzolgCsopKod] = 'A_12'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg] 
                                WHERE [sKSzolgKod] = 'VER'
                                    AND [sSzolgCsopKod] = 'A_13'");

            // sNev is set to the same text for K_UVT in A_121 and A_122. Migracio_8_21_4_1 deletes
            // both of these rows.
            execSqliteCommand(@"UPDATE [sclsKulonSzolg] 
                                SET [sNev] = 'Utánvétel' 
                                WHERE [sSzolgCsopKod] = 'A_121' 
                                    AND [sKSzolgId] = 'K_UVT'");

            execSqliteCommand(@"UPDATE [sclsKulonSzolg] 
                                SET [sNev] = 'Utánvétel' 
                                WHERE [sSzolgCsopKod] = 'A_122' 
                                    AND [sKSzolgId] = 'K_UVT'");

            // This clears sKizartKSzolgok to an empty string, not NULL, leaving K_ENY in A_121
            // with no exclusions. This update and the two below set sErtRelacio to 'K' for three
            // A_121 services.
            execSqliteCommand(@"UPDATE [sclsKulonSzolg] 
                                SET [sKizartKSzolgok] = '', 
                                    [sErtRelacio] = 'K' 
                                WHERE [sSzolgCsopKod] = 'A_121' 
                                    AND [sKSzolgId] = 'K_ENY'");

            execSqliteCommand(@"UPDATE [sclsKulonSzolg] 
                                SET [sErtRelacio] = 'K' 
                                WHERE [sSzolgCsopKod] = 'A_121' 
                                    AND [sKSzolgId] = 'K_LEZ'");

            execSqliteCommand(@"UPDATE [sclsKulonSzolg] 
                                SET [sErtRelacio] = 'K' 
                                WHERE [sSzolgCsopKod] = 'A_121' 
                                    AND [sKSzolgId] = 'K_PSZ'");

            // K_HUL in group A_175 gets K_INV as its sAlapKSzolg.
            execSqliteCommand(@"UPDATE [sclsKulonSzolg] 
                                SET [sAlapKSzolg] = 'K_INV' 
                                WHERE [sSzolgCsopKod] = 'A_175' 
                                    AND [sKSzolgId] = 'K_HUL'");

            // K_PSZ in A_13 loses all its exclusions. Twelve other A_13 rows are deleted further
            // down.
            execSqliteCommand(@"UPDATE [sclsKulonSzolg] 
                                SET [sKizartKSzolgok] = '' 
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_PSZ'");

            // Each delete removes one (group, id) pair: two from A_121 and one from A_123, then
            // twelve from A_13.
            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_121' 
                                    AND [sKSzolgId] = 'K_ETV'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_121' 
                                    AND [sKSzolgId] = 'K_TET'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_123' 
                                    AND [sKSzolgId] = 'K_EFF'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_BER'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_EFC'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_EFF'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_ETV'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_LX'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_SKZ'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_TEV'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_TOR'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_UVT'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_VAR'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_KRF'");

            execSqliteCommand(@"DELETE FROM [sclsKulonSzolg]
                                WHERE [sSzolgCsopKod] = 'A_13' 
                                    AND [sKSzolgId] = 'K_KRC'");

            // Renames product P_UPB, setting both sNev and the shorter sRovNev in one statement.
            execSqliteCommand(@"UPDATE [sclsPostaiTermek] 
                                SET [sNev] = 'ÁF-s Üzleti Csomag', [sRovNev] = 'ÁF-Üzl. Csg.' 
                                WHERE [sPTermekId] = 'P_UPB'");

            // Mappings in sclsTipusXSzolg are deleted by the triple of sKuldTipus, iHossz and
            // sOrszKod. sOrszKod = '' matches only rows holding an empty string. A row whose
            // sOrszKod is NULL does not compare equal, so it stays.
            execSqliteCommand(@"DELETE FROM [sclsTipusXSzolg]
                                WHERE [sKuldTipus] = 'CO' 
                                    AND [iHossz] = '20' 
                                    AND [sOrszKod] = ''");

            execSqliteCommand(@"DELETE FROM [sclsTipusXSzolg]
                                WHERE [sKuldTipus] = 'CO' 
                                    AND [iHossz] = '12' 
                                    AND [sOrszKod] = ''");

            execSqliteCommand(@"DELETE FROM [sclsTipusXSzolg]
                                WHERE [sKuldTipus] = 'CR' 
                                    AND [iHossz] = '26' 
                                    AND [sOrszKod] = ''");

            execSqliteCommand(@"DELETE FROM [sclsTipusXSzolg]
                                WHERE [sKuldTipus] = 'CR' 
                                    AND [iHossz] = '12' 
                                    AND [sOrszKod] = ''");

            // This is the only mapping here that is tied to a country code: EE with iHossz 13 and
            // sOrszKod 'HU'.
            execSqliteCommand(@"DELETE FROM [sclsTipusXSzolg]
                                WHERE [sKuldTipus] = 'EE' 
                                    AND [iHossz] = '13' 
                                    AND [sOrszKod] = 'HU'");

            execSqliteCommand(@"DELETE FROM [sclsTipusXSzolg]
                                WHERE [sKuldTipus] = 'CX' 
                                    AND [iHossz] = '8' 
                                    AND [sOrszKod] = ''");

            // sErtRelacio 'K' is also set on two sclsSzolgaltatas rows, A_121_CSG and A_13_EMS.
            // This is the same flag given to the three A_121 additional services above.
            execSqliteCommand(@"UPDATE [sclsSzolgaltatas] 
                                SET [sErtRelacio] = 'K' 
                                WHERE [sSzolgId] = 'A_121_CSG'");

            execSqliteCommand(@"UPDATE [sclsSzolgaltatas] 
                                SET [sErtRelacio] = 'K' 
                                WHERE [sSzolgId] = 'A_13_EMS'");

            // The display names of V_CSG_2, V_EMS_1 and V_UZL_2 are rewritten one statement each.
            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                                SET [sNev] = 'Árufizetéses csomag' 
                                WHERE [sValtozatId] = 'V_CSG_2'");

            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                                SET [sNev] = 'Nemzetközi EMS' 
                                WHERE [sValtozatId] = 'V_EMS_1'");

            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                                SET [sNev] = 'Árufizetéses Üzleti csomag' 
                                WHERE [sValtozatId] = 'V_UZL_2'");

            // PV Export procedures
            try {
                // Valasztasok is keyed on (sLista, sKod), so a second insert of the same list and
                // code fails. On a rerun, CREATE TABLE fails first because the table exists, the
                // catch takes over and none of the inserts runs, so rows are not doubled. The same
                // catch also ends the block if any single insert fails, which skips every insert
                // after it.
                execSqliteCommand(@"CREATE TABLE[Valasztasok] (
	                                [sLista] nvarchar(50) NOT NULL,
	                                [sKod] nvarchar(10) NOT NULL,
	                                [sNev] nvarchar(50) NOT NULL,
	                                [sRovNev] nvarchar(20) NULL,
	                                [sParam] nvarchar(30) NULL,
	                                PRIMARY KEY ([sLista], [sKod])
                                    );");

                // Six entries go into the VamKuldFajta list and five into VamDokTipus. sRovNev and
                // sParam are stored as empty strings rather than NULL, although both columns allow
                // NULL.
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamKuldFajta','91','dokumentum','','')");
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamKuldFajta','32','kereskedelmi minta','','')");
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamKuldFajta','21','visszáru','','')");
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamKuldFajta','31','ajándék','','')");
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamKuldFajta','11','eladott áru','','')");
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamKuldFajta','999','egyéb','','')");

                // VamDokTipus entries repeat the code at the start of sNev. For example, sKod
                // '380' has a name that begins with '380 '.
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamDokTipus','325','325 Proforma számla','','')");
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamDokTipus','380','380 Kereskedelmi számla','','')");
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamDokTipus','811','811 Kiviteli engedély','','')");
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamDokTipus','861','861 Származási tanúsítvány','','')");
                execSqliteCommand(@"INSERT INTO [Valasztasok] ([sLista], [sKod], [sNev], [sRovNev], [sParam]) 
                                    values('VamDokTipus','911','911 Behozatali engedély','','')");

            } catch(System.Exception e)
            {
                // just skip the table exists errors if the script is rerun
            }

            // This line is reached whether or not the try block threw, so an existing Valasztasok
            // table does not change the return value.
            return "";
        }
    }
}
