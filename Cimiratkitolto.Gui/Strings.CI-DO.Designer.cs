namespace Cimiratkitolto.Gui {
    internal partial class Strings {
        
        internal static string CIMIRAT_EMAIL_HIBAS {
            get {
                return ResourceManager.GetString("CIMIRAT_EMAIL_HIBAS", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_EMAIL_KULDES_FOLYAMATBAN {
            get {
                return ResourceManager.GetString("CIMIRAT_EMAIL_KULDES_FOLYAMATBAN", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_EMAIL_KULDESRE_JELOLVE {
            get {
                return ResourceManager.GetString("CIMIRAT_EMAIL_KULDESRE_JELOLVE", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_ETIKETT {
            get {
                return ResourceManager.GetString("CIMIRAT_ETIKETT", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_FORMATUMA {
            get {
                return ResourceManager.GetString("CIMIRAT_FORMATUMA", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_KULDESE {
            get {
                return ResourceManager.GetString("CIMIRAT_KULDESE", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_MENTESI_UTVONAL {
            get {
                return ResourceManager.GetString("CIMIRAT_MENTESI_UTVONAL", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_NINCS_NYOMTATVA {
            get {
                return ResourceManager.GetString("CIMIRAT_NINCS_NYOMTATVA", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_NYOMTATAS_BEALLITASOK {
            get {
                return ResourceManager.GetString("CIMIRAT_NYOMTATAS_BEALLITASOK", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_NYOMTATASA {
            get {
                return ResourceManager.GetString("CIMIRAT_NYOMTATASA", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_NYOMTATVA {
            get {
                return ResourceManager.GetString("CIMIRAT_NYOMTATVA", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_POZICIO {
            get {
                return ResourceManager.GetString("CIMIRAT_POZICIO", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_TOVABBITASA_EMAILBEN {
            get {
                return ResourceManager.GetString("CIMIRAT_TOVABBITASA_EMAILBEN", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_UJRA_NYOMTATANDO {
            get {
                return ResourceManager.GetString("CIMIRAT_UJRA_NYOMTATANDO", resourceCulture);
            }
        }
        
        internal static string CIMIRATKITOLTOALKALMAZAS {
            get {
                return ResourceManager.GetString("CIMIRATKITOLTOALKALMAZAS", resourceCulture);
            }
        }
        
        internal static string CIMIRATMEGSZEM {
            get {
                return ResourceManager.GetString("CIMIRATMEGSZEM", resourceCulture);
            }
        }
        
        internal static string CIMIRATNYOMTATVA {
            get {
                return ResourceManager.GetString("CIMIRATNYOMTATVA", resourceCulture);
            }
        }
        
        internal static string CimMaximum64KarakterLehet {
            get {
                return ResourceManager.GetString("CimMaximum64KarakterLehet", resourceCulture);
            }
        }
        
        internal static string CimMegadasaKotelezo {
            get {
                return ResourceManager.GetString("CimMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string CimMinimum2KarakterLegyen {
            get {
                return ResourceManager.GetString("CimMinimum2KarakterLegyen", resourceCulture);
            }
        }
        
        internal static string CimModositas {
            get {
                return ResourceManager.GetString("CimModositas", resourceCulture);
            }
        }
        
        internal static string CIMTAR {
            get {
                return ResourceManager.GetString("CIMTAR", resourceCulture);
            }
        }
        
        internal static string CimTorles {
            get {
                return ResourceManager.GetString("CimTorles", resourceCulture);
            }
        }
        
        internal static string CIMVALTOZAS_MIATT_ERVENYTELEN {
            get {
                return ResourceManager.GetString("CIMVALTOZAS_MIATT_ERVENYTELEN", resourceCulture);
            }
        }
        
        internal static string CimWatermarkContent {
            get {
                return ResourceManager.GetString("CimWatermarkContent", resourceCulture);
            }
        }
        
        internal static string CIMZET_ADATOK {
            get {
                return ResourceManager.GetString("CIMZET_ADATOK", resourceCulture);
            }
        }
        
        internal static string CIMZETT {
            get {
                return ResourceManager.GetString("CIMZETT", resourceCulture);
            }
        }
        
        internal static string CIMZETT_EMAIL_CIME {
            get {
                return ResourceManager.GetString("CIMZETT_EMAIL_CIME", resourceCulture);
            }
        }
        
        internal static string CIMZETT_EMAIL_CIMEK {
            get {
                return ResourceManager.GetString("CIMZETT_EMAIL_CIMEK", resourceCulture);
            }
        }
        
        internal static string CIMZETT_RESZERE_INVERZ_CSOMAG_CIMIRAT {
            get {
                return ResourceManager.GetString("CIMZETT_RESZERE_INVERZ_CSOMAG_CIMIRAT", resourceCulture);
            }
        }
        
        internal static string CIMZETT_RESZERE_TOVABBI_CSOMAG {
            get {
                return ResourceManager.GetString("CIMZETT_RESZERE_TOVABBI_CSOMAG", resourceCulture);
            }
        }
        
        internal static string CIMZETT_TELEFON_CSAK_MOBIL {
            get {
                return ResourceManager.GetString("CIMZETT_TELEFON_CSAK_MOBIL", resourceCulture);
            }
        }
        
        internal static string CimzettCim {
            get {
                return ResourceManager.GetString("CimzettCim", resourceCulture);
            }
        }
        
        internal static string CIMZETTEK {
            get {
                return ResourceManager.GetString("CIMZETTEK", resourceCulture);
            }
        }
        
        internal static string CimzettEmail {
            get {
                return ResourceManager.GetString("CimzettEmail", resourceCulture);
            }
        }
        
        internal static string CimzettKeresesCaption {
            get {
                return ResourceManager.GetString("CimzettKeresesCaption", resourceCulture);
            }
        }
        
        internal static string CimzettKodCaption {
            get {
                return ResourceManager.GetString("CimzettKodCaption", resourceCulture);
            }
        }
        
        internal static string CimzettNev {
            get {
                return ResourceManager.GetString("CimzettNev", resourceCulture);
            }
        }
        
        internal static string CimzettNevCaption {
            get {
                return ResourceManager.GetString("CimzettNevCaption", resourceCulture);
            }
        }
        
        internal static string CM {
            get {
                return ResourceManager.GetString("CM", resourceCulture);
            }
        }
        
        internal static string CNYBEALL_CIMZETT_ELERHETOSEGE {
            get {
                return ResourceManager.GetString("CNYBEALL_CIMZETT_ELERHETOSEGE", resourceCulture);
            }
        }
        
        internal static string CNYBEALL_EGYEB {
            get {
                return ResourceManager.GetString("CNYBEALL_EGYEB", resourceCulture);
            }
        }
        
        internal static string CNYBEALL_FELADO_ELERHETOSEGE {
            get {
                return ResourceManager.GetString("CNYBEALL_FELADO_ELERHETOSEGE", resourceCulture);
            }
        }
        
        internal static string CNYBEALL_HEADER1 {
            get {
                return ResourceManager.GetString("CNYBEALL_HEADER1", resourceCulture);
            }
        }
        
        internal static string COL_ALAPDIJ {
            get {
                return ResourceManager.GetString("COL_ALAPDIJ", resourceCulture);
            }
        }
        
        internal static string COL_ARU_TARTALOM {
            get {
                return ResourceManager.GetString("COL_ARU_TARTALOM", resourceCulture);
            }
        }
        
        internal static string COL_BETOLTES_DATUMA {
            get {
                return ResourceManager.GetString("COL_BETOLTES_DATUMA", resourceCulture);
            }
        }
        
        internal static string COL_CIM {
            get {
                return ResourceManager.GetString("COL_CIM", resourceCulture);
            }
        }
        
        internal static string COL_CIMADATMEGJEGYZES {
            get {
                return ResourceManager.GetString("COL_CIMADATMEGJEGYZES", resourceCulture);
            }
        }
        
        internal static string COL_CIMIRAT {
            get {
                return ResourceManager.GetString("COL_CIMIRAT", resourceCulture);
            }
        }
        
        internal static string COL_CIMKOZTHSZ {
            get {
                return ResourceManager.GetString("COL_CIMKOZTHSZ", resourceCulture);
            }
        }
        
        internal static string COL_CIMKOZTJELLEG {
            get {
                return ResourceManager.GetString("COL_CIMKOZTJELLEG", resourceCulture);
            }
        }
        
        internal static string COL_CIMKOZTNEV {
            get {
                return ResourceManager.GetString("COL_CIMKOZTNEV", resourceCulture);
            }
        }
        
        internal static string COL_DIJ {
            get {
                return ResourceManager.GetString("COL_DIJ", resourceCulture);
            }
        }
        
        internal static string COL_DIJ_KERESES {
            get {
                return ResourceManager.GetString("COL_DIJ_KERESES", resourceCulture);
            }
        }
        
        internal static string COL_DOKUMENTUM_DOKUMENTUM_NYOMTATVANYSZAM {
            get {
                return ResourceManager.GetString("COL_DOKUMENTUM_DOKUMENTUM_NYOMTATVANYSZAM", resourceCulture);
            }
        }
        
        internal static string COL_DOKUMENTUM_DOKUMENTUM_TIPUS {
            get {
                return ResourceManager.GetString("COL_DOKUMENTUM_DOKUMENTUM_TIPUS", resourceCulture);
            }
        }
        
        internal static string COL_DOKUMENTUM_ENGEDELYSZAM {
            get {
                return ResourceManager.GetString("COL_DOKUMENTUM_ENGEDELYSZAM", resourceCulture);
            }
        }
        
        internal static string COL_DOKUMENTUM_NEV {
            get {
                return ResourceManager.GetString("COL_DOKUMENTUM_NEV", resourceCulture);
            }
        }
        
        internal static string COL_EFC_EMAIL {
            get {
                return ResourceManager.GetString("COL_EFC_EMAIL", resourceCulture);
            }
        }
        
        internal static string COL_ELOALLITAS_DATUMA {
            get {
                return ResourceManager.GetString("COL_ELOALLITAS_DATUMA", resourceCulture);
            }
        }
        
        internal static string COL_EMAIL {
            get {
                return ResourceManager.GetString("COL_EMAIL", resourceCulture);
            }
        }
        
        internal static string COL_EMS_PICK_PACK {
            get {
                return ResourceManager.GetString("COL_EMS_PICK_PACK", resourceCulture);
            }
        }
        
        internal static string COL_ENY {
            get {
                return ResourceManager.GetString("COL_ENY", resourceCulture);
            }
        }
        
        internal static string COL_ERTEK {
            get {
                return ResourceManager.GetString("COL_ERTEK", resourceCulture);
            }
        }
        
        internal static string COL_ERV_IG {
            get {
                return ResourceManager.GetString("COL_ERV_IG", resourceCulture);
            }
        }
        
        internal static string COL_ERV_TOL {
            get {
                return ResourceManager.GetString("COL_ERV_TOL", resourceCulture);
            }
        }
        
        internal static string COL_EXPORT_ENGEDELYSZAM {
            get {
                return ResourceManager.GetString("COL_EXPORT_ENGEDELYSZAM", resourceCulture);
            }
        }
        
        internal static string COL_FAJLNEV {
            get {
                return ResourceManager.GetString("COL_FAJLNEV", resourceCulture);
            }
        }
        
        internal static string COL_FAX {
            get {
                return ResourceManager.GetString("COL_FAX", resourceCulture);
            }
        }
        
        internal static string COL_FELADASDATUMA {
            get {
                return ResourceManager.GetString("COL_FELADASDATUMA", resourceCulture);
            }
        }
        
        internal static string COL_FIXNAP {
            get {
                return ResourceManager.GetString("COL_FIXNAP", resourceCulture);
            }
        }
        
        internal static string COL_HULLADEK {
            get {
                return ResourceManager.GetString("COL_HULLADEK", resourceCulture);
            }
        }
        
        internal static string COL_IRANY {
            get {
                return ResourceManager.GetString("COL_IRANY", resourceCulture);
            }
        }
        
        internal static string COL_IRSZAM {
            get {
                return ResourceManager.GetString("COL_IRSZAM", resourceCulture);
            }
        }
        
        internal static string COL_JEGYZEKNEV {
            get {
                return ResourceManager.GetString("COL_JEGYZEKNEV", resourceCulture);
            }
        }
        
        internal static string COL_JEGYZNEV {
            get {
                return ResourceManager.GetString("COL_JEGYZNEV", resourceCulture);
            }
        }
        
        internal static string COL_KEZBESITHETETLENSEG_RENDELKEZES {
            get {
                return ResourceManager.GetString("COL_KEZBESITHETETLENSEG_RENDELKEZES", resourceCulture);
            }
        }
        
        internal static string COL_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER {
            get {
                return ResourceManager.GetString("COL_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER", resourceCulture);
            }
        }
        
        internal static string COL_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD {
            get {
                return ResourceManager.GetString("COL_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD", resourceCulture);
            }
        }
        
        internal static string COL_KEZBESITOHELY {
            get {
                return ResourceManager.GetString("COL_KEZBESITOHELY", resourceCulture);
            }
        }
        
        internal static string COL_KEZBESITOHELY_KERESES {
            get {
                return ResourceManager.GetString("COL_KEZBESITOHELY_KERESES", resourceCulture);
            }
        }
        
        internal static string COL_KEZBMOD {
            get {
                return ResourceManager.GetString("COL_KEZBMOD", resourceCulture);
            }
        }
        
        internal static string COL_KISERO_OKIRAT_AZONOSITO {
            get {
                return ResourceManager.GetString("COL_KISERO_OKIRAT_AZONOSITO", resourceCulture);
            }
        }
        
        internal static string COL_KOZTHSZ {
            get {
                return ResourceManager.GetString("COL_KOZTHSZ", resourceCulture);
            }
        }
        
        internal static string COL_KOZTJELLEG {
            get {
                return ResourceManager.GetString("COL_KOZTJELLEG", resourceCulture);
            }
        }
        
        internal static string COL_KOZTNEV {
            get {
                return ResourceManager.GetString("COL_KOZTNEV", resourceCulture);
            }
        }
        
        internal static string COL_KSZOLGOK {
            get {
                return ResourceManager.GetString("COL_KSZOLGOK", resourceCulture);
            }
        }
        
        internal static string COL_KSZOLGOK_DIJA {
            get {
                return ResourceManager.GetString("COL_KSZOLGOK_DIJA", resourceCulture);
            }
        }
        
        internal static string COL_KULDEMENY_MEGJEGYZES {
            get {
                return ResourceManager.GetString("COL_KULDEMENY_MEGJEGYZES", resourceCulture);
            }
        }
        
        internal static string COL_KULDEMENY_TIPUS {
            get {
                return ResourceManager.GetString("COL_KULDEMENY_TIPUS", resourceCulture);
            }
        }
        
        internal static string COL_KULDEMENYKATEGORIA {
            get {
                return ResourceManager.GetString("COL_KULDEMENYKATEGORIA", resourceCulture);
            }
        }
        
        internal static string COL_KULDEMENYKATEGORIA_MAGYARAZAT {
            get {
                return ResourceManager.GetString("COL_KULDEMENYKATEGORIA_MAGYARAZAT", resourceCulture);
            }
        }
        
        internal static string COL_KULDEMENYTIPUS {
            get {
                return ResourceManager.GetString("COL_KULDEMENYTIPUS", resourceCulture);
            }
        }
        
        internal static string COL_MASOLATOKSZAMA {
            get {
                return ResourceManager.GetString("COL_MASOLATOKSZAMA", resourceCulture);
            }
        }
        
        internal static string COL_MEGJ {
            get {
                return ResourceManager.GetString("COL_MEGJ", resourceCulture);
            }
        }
        
        internal static string COL_MERETX {
            get {
                return ResourceManager.GetString("COL_MERETX", resourceCulture);
            }
        }
        
        internal static string COL_MERETY {
            get {
                return ResourceManager.GetString("COL_MERETY", resourceCulture);
            }
        }
        
        internal static string COL_MERETZ {
            get {
                return ResourceManager.GetString("COL_MERETZ", resourceCulture);
            }
        }
        
        internal static string COL_NEMZETKOZI_UV {
            get {
                return ResourceManager.GetString("COL_NEMZETKOZI_UV", resourceCulture);
            }
        }
        
        internal static string COL_NEV {
            get {
                return ResourceManager.GetString("COL_NEV", resourceCulture);
            }
        }
        
        internal static string COL_NEV_KERESES {
            get {
                return ResourceManager.GetString("COL_NEV_KERESES", resourceCulture);
            }
        }
        
        internal static string COL_ORSZAG {
            get {
                return ResourceManager.GetString("COL_ORSZAG", resourceCulture);
            }
        }
        
        internal static string COL_PARTNERKOD {
            get {
                return ResourceManager.GetString("COL_PARTNERKOD", resourceCulture);
            }
        }
        
        internal static string COL_TELVOTIANEV {
            get {
                return ResourceManager.GetString("COL_TELVOTIANEV", resourceCulture);
            }
        }
        
        internal static string COL_POTLAPSZAM {
            get {
                return ResourceManager.GetString("COL_POTLAPSZAM", resourceCulture);
            }
        }
        
        internal static string COL_PRINT_PACK {
            get {
                return ResourceManager.GetString("COL_PRINT_PACK", resourceCulture);
            }
        }
        
        internal static string COL_RAGSZ_KEZDO {
            get {
                return ResourceManager.GetString("COL_RAGSZ_KEZDO", resourceCulture);
            }
        }
        
        internal static string COL_RAGSZ_ZARO {
            get {
                return ResourceManager.GetString("COL_RAGSZ_ZARO", resourceCulture);
            }
        }
        
        internal static string COL_RAGSZAM {
            get {
                return ResourceManager.GetString("COL_RAGSZAM", resourceCulture);
            }
        }
        
        internal static string COL_SORSZ {
            get {
                return ResourceManager.GetString("COL_SORSZ", resourceCulture);
            }
        }
        
        internal static string COL_SORSZAM {
            get {
                return ResourceManager.GetString("COL_SORSZAM", resourceCulture);
            }
        }
        
        internal static string COL_SZERVEZET {
            get {
                return ResourceManager.GetString("COL_SZERVEZET", resourceCulture);
            }
        }
        
        internal static string COL_SZERVEZETNEV {
            get {
                return ResourceManager.GetString("COL_SZERVEZETNEV", resourceCulture);
            }
        }
        
        internal static string COL_TELEPULES {
            get {
                return ResourceManager.GetString("COL_TELEPULES", resourceCulture);
            }
        }
        
        internal static string COL_TELEPULES_KERESES {
            get {
                return ResourceManager.GetString("COL_TELEPULES_KERESES", resourceCulture);
            }
        }
        
        internal static string COL_TELSZAM {
            get {
                return ResourceManager.GetString("COL_TELSZAM", resourceCulture);
            }
        }
        
        internal static string COL_TERTIVEVENY {
            get {
                return ResourceManager.GetString("COL_TERTIVEVENY", resourceCulture);
            }
        }
        
        internal static string COL_TOBBLETSZOLG {
            get {
                return ResourceManager.GetString("COL_TOBBLETSZOLG", resourceCulture);
            }
        }
        
        internal static string COL_TOMEG {
            get {
                return ResourceManager.GetString("COL_TOMEG", resourceCulture);
            }
        }
        
        internal static string COL_TORZSADATOK {
            get {
                return ResourceManager.GetString("COL_TORZSADATOK", resourceCulture);
            }
        }
        
        internal static string COL_UGYF1 {
            get {
                return ResourceManager.GetString("COL_UGYF1", resourceCulture);
            }
        }
        
        internal static string COL_UGYF2 {
            get {
                return ResourceManager.GetString("COL_UGYF2", resourceCulture);
            }
        }
        
        internal static string COL_UV {
            get {
                return ResourceManager.GetString("COL_UV", resourceCulture);
            }
        }
        
        internal static string COL_VALUTA_ERTEK {
            get {
                return ResourceManager.GetString("COL_VALUTA_ERTEK", resourceCulture);
            }
        }
        
        internal static string COL_VALUTANEM {
            get {
                return ResourceManager.GetString("COL_VALUTANEM", resourceCulture);
            }
        }
        
        internal static string COL_VAM_TELEL_ARU_SULY {
            get {
                return ResourceManager.GetString("COL_VAM_TELEL_ARU_SULY", resourceCulture);
            }
        }
        
        internal static string CONCURR_JEGYZEK_LEZARVA {
            get {
                return ResourceManager.GetString("CONCURR_JEGYZEK_LEZARVA", resourceCulture);
            }
        }
        
        internal static string CONCURR_MARTOROLTEK {
            get {
                return ResourceManager.GetString("CONCURR_MARTOROLTEK", resourceCulture);
            }
        }
        
        internal static string CONFIG_ONLINE_MODE {
            get {
                return ResourceManager.GetString("CONFIG_ONLINE_MODE", resourceCulture);
            }
        }
        
        internal static string CONFIRM {
            get {
                return ResourceManager.GetString("CONFIRM", resourceCulture);
            }
        }
        
        internal static string CramMD5 {
            get {
                return ResourceManager.GetString("CramMD5", resourceCulture);
            }
        }
        
        internal static string CSOKKENTETT_CIM_ELLENORZES {
            get {
                return ResourceManager.GetString("CSOKKENTETT_CIM_ELLENORZES", resourceCulture);
            }
        }
        
        internal static string CSOMAGATVETELHELYE {
            get {
                return ResourceManager.GetString("CSOMAGATVETELHELYE", resourceCulture);
            }
        }
        
        internal static string CSOMAGAUTOMATA_EMAIL_KOTELEZO {
            get {
                return ResourceManager.GetString("CSOMAGAUTOMATA_EMAIL_KOTELEZO", resourceCulture);
            }
        }
        
        internal static string CSOMAGAZONOSITO {
            get {
                return ResourceManager.GetString("CSOMAGAZONOSITO", resourceCulture);
            }
        }
        
        internal static string CSOMAGBESZALLITAS {
            get {
                return ResourceManager.GetString("CSOMAGBESZALLITAS", resourceCulture);
            }
        }
        
        internal static string CSOP_KIJ_IG {
            get {
                return ResourceManager.GetString("CSOP_KIJ_IG", resourceCulture);
            }
        }
        
        internal static string CSOP_KIJ_OSSZES {
            get {
                return ResourceManager.GetString("CSOP_KIJ_OSSZES", resourceCulture);
            }
        }
        
        internal static string CSOP_KIJ_SORSZ_TART {
            get {
                return ResourceManager.GetString("CSOP_KIJ_SORSZ_TART", resourceCulture);
            }
        }
        
        internal static string CSOP_KIJ_TOL {
            get {
                return ResourceManager.GetString("CSOP_KIJ_TOL", resourceCulture);
            }
        }
        
        internal static string CSOP_KIJ_VISSZAVON {
            get {
                return ResourceManager.GetString("CSOP_KIJ_VISSZAVON", resourceCulture);
            }
        }
        
        internal static string CSOP_KIJELOL_AKTUALISIG {
            get {
                return ResourceManager.GetString("CSOP_KIJELOL_AKTUALISIG", resourceCulture);
            }
        }
        
        internal static string CSOP_KIJELOL_AKTUALISTOL {
            get {
                return ResourceManager.GetString("CSOP_KIJELOL_AKTUALISTOL", resourceCulture);
            }
        }
        
        internal static string CSOP_KIJELOLES_TITLE {
            get {
                return ResourceManager.GetString("CSOP_KIJELOLES_TITLE", resourceCulture);
            }
        }
        
        internal static string CSOPORTOS_KIJELOLES {
            get {
                return ResourceManager.GetString("CSOPORTOS_KIJELOLES", resourceCulture);
            }
        }
        
        internal static string CSV_DOC {
            get {
                return ResourceManager.GetString("CSV_DOC", resourceCulture);
            }
        }
        
        internal static string DARABSZAM {
            get {
                return ResourceManager.GetString("DARABSZAM", resourceCulture);
            }
        }
        
        internal static string DATEVALID1 {
            get {
                return ResourceManager.GetString("DATEVALID1", resourceCulture);
            }
        }
        
        internal static string DATUMIG {
            get {
                return ResourceManager.GetString("DATUMIG", resourceCulture);
            }
        }
        
        internal static string DATUMTOL {
            get {
                return ResourceManager.GetString("DATUMTOL", resourceCulture);
            }
        }
        
        internal static string DB {
            get {
                return ResourceManager.GetString("DB", resourceCulture);
            }
        }
        
        internal static string DECVALIDATIONRES1 {
            get {
                return ResourceManager.GetString("DECVALIDATIONRES1", resourceCulture);
            }
        }
        
        internal static string DECVALIDATIONRES2 {
            get {
                return ResourceManager.GetString("DECVALIDATIONRES2", resourceCulture);
            }
        }
        
        internal static string DEJLEK_ADATOK_MEGADASA {
            get {
                return ResourceManager.GetString("DEJLEK_ADATOK_MEGADASA", resourceCulture);
            }
        }
        
        internal static string DIJ_OSSZESEN {
            get {
                return ResourceManager.GetString("DIJ_OSSZESEN", resourceCulture);
            }
        }
        
        internal static string DIJ_TIPUS {
            get {
                return ResourceManager.GetString("DIJ_TIPUS", resourceCulture);
            }
        }
        
        internal static string DIJMENTES {
            get {
                return ResourceManager.GetString("DIJMENTES", resourceCulture);
            }
        }
        
        internal static string DIJT_ALAPDIJ_SZOR_01 {
            get {
                return ResourceManager.GetString("DIJT_ALAPDIJ_SZOR_01", resourceCulture);
            }
        }
        
        internal static string DIJT_ATUTALASOS_01 {
            get {
                return ResourceManager.GetString("DIJT_ATUTALASOS_01", resourceCulture);
            }
        }
        
        internal static string DIJT_DB_PER_CIMZETT_01 {
            get {
                return ResourceManager.GetString("DIJT_DB_PER_CIMZETT_01", resourceCulture);
            }
        }
        
        internal static string DIJT_FELETT_01 {
            get {
                return ResourceManager.GetString("DIJT_FELETT_01", resourceCulture);
            }
        }
        
        internal static string DIJT_FT_FELETT_MINDEN_FT_UTAN_FT_01 {
            get {
                return ResourceManager.GetString("DIJT_FT_FELETT_MINDEN_FT_UTAN_FT_01", resourceCulture);
            }
        }
        
        internal static string DIJT_FT_IG_01 {
            get {
                return ResourceManager.GetString("DIJT_FT_IG_01", resourceCulture);
            }
        }
        
        internal static string DIJT_FT_PER_KG_01 {
            get {
                return ResourceManager.GetString("DIJT_FT_PER_KG_01", resourceCulture);
            }
        }
        
        internal static string DIJT_FT_TOL_01 {
            get {
                return ResourceManager.GetString("DIJT_FT_TOL_01", resourceCulture);
            }
        }
        
        internal static string DIJT_KESZPENZES_01 {
            get {
                return ResourceManager.GetString("DIJT_KESZPENZES_01", resourceCulture);
            }
        }
        
        internal static string DIJT_KETDARABFELETT_01 {
            get {
                return ResourceManager.GetString("DIJT_KETDARABFELETT_01", resourceCulture);
            }
        }
        
        internal static string DIJT_KETDARABIG_01 {
            get {
                return ResourceManager.GetString("DIJT_KETDARABIG_01", resourceCulture);
            }
        }
        
        internal static string DIJT_KG_FELETT_01 {
            get {
                return ResourceManager.GetString("DIJT_KG_FELETT_01", resourceCulture);
            }
        }
        
        internal static string DIJT_KG_IG_01 {
            get {
                return ResourceManager.GetString("DIJT_KG_IG_01", resourceCulture);
            }
        }
        
        internal static string DIJT_MINDEN_FT_UTAN_FT_01 {
            get {
                return ResourceManager.GetString("DIJT_MINDEN_FT_UTAN_FT_01", resourceCulture);
            }
        }
        
        internal static string DIJT_MINDEN_POSTAHELY {
            get {
                return ResourceManager.GetString("DIJT_MINDEN_POSTAHELY", resourceCulture);
            }
        }
        
        internal static string DIJT_ORAS_01 {
            get {
                return ResourceManager.GetString("DIJT_ORAS_01", resourceCulture);
            }
        }
        
        internal static string DIJT_ORZESIIDO_NULLA_01 {
            get {
                return ResourceManager.GetString("DIJT_ORZESIIDO_NULLA_01", resourceCulture);
            }
        }
        
        internal static string DIJT_ORZESIIDO_NULLA_02 {
            get {
                return ResourceManager.GetString("DIJT_ORZESIIDO_NULLA_02", resourceCulture);
            }
        }
        
        internal static string DIJT_ORZESIIDO_OT_01 {
            get {
                return ResourceManager.GetString("DIJT_ORZESIIDO_OT_01", resourceCulture);
            }
        }
        
        internal static string DIJT_ORZESIIDO_TIZ_01 {
            get {
                return ResourceManager.GetString("DIJT_ORZESIIDO_TIZ_01", resourceCulture);
            }
        }
        
        internal static string DIJTABLAZAT {
            get {
                return ResourceManager.GetString("DIJTABLAZAT", resourceCulture);
            }
        }
        
        internal static string DOCREAD_ERROR {
            get {
                return ResourceManager.GetString("DOCREAD_ERROR", resourceCulture);
            }
        }
        
        internal static string DOCWRITE_ERROR {
            get {
                return ResourceManager.GetString("DOCWRITE_ERROR", resourceCulture);
            }
        }
        
        internal static string DOKUMENTUM {
            get {
                return ResourceManager.GetString("DOKUMENTUM", resourceCulture);
            }
        }
        
        internal static string DOKUMENTUM_AZONOSITOSZAMA {
            get {
                return ResourceManager.GetString("DOKUMENTUM_AZONOSITOSZAMA", resourceCulture);
            }
        }
        
        internal static string DokumentumokRogziteseNemEngedelyezett {
            get {
                return ResourceManager.GetString("DokumentumokRogziteseNemEngedelyezett", resourceCulture);
            }
        }
        
        internal static string DOKUMENTUMTIPUS_BEHOZATALIENGEDELY {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_BEHOZATALIENGEDELY", resourceCulture);
            }
        }
        
        internal static string DOKUMENTUMTIPUS_EMS {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_EMS", resourceCulture);
            }
        }
        
        internal static string DOKUMENTUMTIPUS_ENGEDELY {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_ENGEDELY", resourceCulture);
            }
        }
        
        internal static string DOKUMENTUMTIPUS_FELADASIMEGJEGYZES {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_FELADASIMEGJEGYZES", resourceCulture);
            }
        }
        
        internal static string DOKUMENTUMTIPUS_KERESKEDELMISZAMLA {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_KERESKEDELMISZAMLA", resourceCulture);
            }
        }
        
        internal static string DOKUMENTUMTIPUS_KIVITELIENGEDELY {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_KIVITELIENGEDELY", resourceCulture);
            }
        }
        
        internal static string DOKUMENTUMTIPUS_MEGBIZASSZALLITASRENDELES {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_MEGBIZASSZALLITASRENDELES", resourceCulture);
            }
        }
        
        internal static string DOKUMENTUMTIPUS_PREFERALTSZARMAZASITANUSITVANY {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_PREFERALTSZARMAZASITANUSITVANY", resourceCulture);
            }
        }
    }
}
