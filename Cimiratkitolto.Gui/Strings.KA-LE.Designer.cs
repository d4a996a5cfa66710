namespace Cimiratkitolto.Gui
{
    internal partial class Strings {
        
        internal static string KAPCSOLODAS {
            get {
                return ResourceManager.GetString("KAPCSOLODAS", resourceCulture);
            }
        }
        
        internal static string KERDES {
            get {
                return ResourceManager.GetString("KERDES", resourceCulture);
            }
        }
        
        internal static string KERESES {
            get {
                return ResourceManager.GetString("KERESES", resourceCulture);
            }
        }
        
        internal static string KERESES_EGYSZERU {
            get {
                return ResourceManager.GetString("KERESES_EGYSZERU", resourceCulture);
            }
        }
        
        internal static string KERESES_FELAD_DATUM {
            get {
                return ResourceManager.GetString("KERESES_FELAD_DATUM", resourceCulture);
            }
        }
        
        internal static string KERESES_FELADOJEGYZEK_NEVE {
            get {
                return ResourceManager.GetString("KERESES_FELADOJEGYZEK_NEVE", resourceCulture);
            }
        }
        
        internal static string KERESES_LEZART_NEMZETKOZIFELADOJEGYZEKEK {
            get {
                return ResourceManager.GetString("KERESES_LEZART_NEMZETKOZIFELADOJEGYZEKEK", resourceCulture);
            }
        }
        
        internal static string KERESES_OSSZETETT {
            get {
                return ResourceManager.GetString("KERESES_OSSZETETT", resourceCulture);
            }
        }
        
        internal static string KERESESI_FELTETELEK {
            get {
                return ResourceManager.GetString("KERESESI_FELTETELEK", resourceCulture);
            }
        }
        
        internal static string KERESETT_SZOVEG {
            get {
                return ResourceManager.GetString("KERESETT_SZOVEG", resourceCulture);
            }
        }
        
        internal static string KERESETT_SZOVEG_WATERMARK {
            get {
                return ResourceManager.GetString("KERESETT_SZOVEG_WATERMARK", resourceCulture);
            }
        }
        
        internal static string KEVES_RAGSZAM {
            get {
                return ResourceManager.GetString("KEVES_RAGSZAM", resourceCulture);
            }
        }
        
        internal static string KEY_DOC {
            get {
                return ResourceManager.GetString("KEY_DOC", resourceCulture);
            }
        }
        
        internal static string KEZBESITESI_MOD {
            get {
                return ResourceManager.GetString("KEZBESITESI_MOD", resourceCulture);
            }
        }
        
        internal static string KezbesitesiMod {
            get {
                return ResourceManager.GetString("KezbesitesiMod", resourceCulture);
            }
        }
        
        internal static string KEZBESITHETETLENSEG_RENDELKEZES {
            get {
                return ResourceManager.GetString("KEZBESITHETETLENSEG_RENDELKEZES", resourceCulture);
            }
        }
        
        internal static string KEZBESITHETETLENSEG_RENDELKEZES_AZONNAL_KULDJEK_VISSZA_A_FELADONAK {
            get {
                return ResourceManager.GetString("KEZBESITHETETLENSEG_RENDELKEZES_AZONNAL_KULDJEK_VISSZA_A_FELADONAK", resourceCulture);
            }
        }
        
        internal static string KEZBESITHETETLENSEG_RENDELKEZES_KEZELJEK_UGY_MINT_AMIROL_LEMONDTAK {
            get {
                return ResourceManager.GetString("KEZBESITHETETLENSEG_RENDELKEZES_KEZELJEK_UGY_MINT_AMIROL_LEMONDTAK", resourceCulture);
            }
        }
        
        internal static string KEZBESITHETETLENSEG_RENDELKEZES_KULDJEK_A_CIMZETTNEK_AZ_ALABBI_CIMRE {
            get {
                return ResourceManager.GetString("KEZBESITHETETLENSEG_RENDELKEZES_KULDJEK_A_CIMZETTNEK_AZ_ALABBI_CIMRE", resourceCulture);
            }
        }
        
        internal static string KEZBESITHETETLENSEG_RENDELKEZES_KULDJEK_VISSZA_A_FELADONAK_X_NAP_UTAN {
            get {
                return ResourceManager.GetString("KEZBESITHETETLENSEG_RENDELKEZES_KULDJEK_VISSZA_A_FELADONAK_X_NAP_UTAN", resourceCulture);
            }
        }
        
        internal static string KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER {
            get {
                return ResourceManager.GetString("KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER", resourceCulture);
            }
        }
        
        internal static string KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD {
            get {
                return ResourceManager.GetString("KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD", resourceCulture);
            }
        }
        
        internal static string KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD_FELULETI {
            get {
                return ResourceManager.GetString("KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD_FELULETI", resourceCulture);
            }
        }
        
        internal static string KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD_LEGI {
            get {
                return ResourceManager.GetString("KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD_LEGI", resourceCulture);
            }
        }
        
        internal static string KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimHosszaMaximum45KarekterLehet {
            get {
                return ResourceManager.GetString("KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimHosszaMaximum45KarekterLehet", resourceCulture);
            }
        }
        
        internal static string KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimMegadasaKotelezo {
            get {
                return ResourceManager.GetString("KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzama1Es99KozeKellHogyEssen {
            get {
                return ResourceManager.GetString("KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzama1Es99KozeKellHogyEssen", resourceCulture);
            }
        }
        
        internal static string KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamanakMegadasaKotelezo {
            get {
                return ResourceManager.GetString("KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamanakMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamaNemMegfelelo {
            get {
                return ResourceManager.GetString("KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamaNemMegfelelo", resourceCulture);
            }
        }
        
        internal static string KezbesithetetlensegRendelkezesMegadasaKotelezo {
            get {
                return ResourceManager.GetString("KezbesithetetlensegRendelkezesMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string KezbesithetetlensegRendelkezesSzallitasiModNemMegfelelo {
            get {
                return ResourceManager.GetString("KezbesithetetlensegRendelkezesSzallitasiModNemMegfelelo", resourceCulture);
            }
        }
        
        internal static string KEZBFIXNAP_OSZLOP {
            get {
                return ResourceManager.GetString("KEZBFIXNAP_OSZLOP", resourceCulture);
            }
        }
        
        internal static string KEZIKONYV {
            get {
                return ResourceManager.GetString("KEZIKONYV", resourceCulture);
            }
        }
        
        internal static string KEZIKONYV_HIBA {
            get {
                return ResourceManager.GetString("KEZIKONYV_HIBA", resourceCulture);
            }
        }
        
        internal static string KIJELOLES_FELOLDAS {
            get {
                return ResourceManager.GetString("KIJELOLES_FELOLDAS", resourceCulture);
            }
        }
        
        internal static string KIJELOLT_SOR_DB {
            get {
                return ResourceManager.GetString("KIJELOLT_SOR_DB", resourceCulture);
            }
        }
        
        internal static string KILEPES {
            get {
                return ResourceManager.GetString("KILEPES", resourceCulture);
            }
        }
        
        internal static string KILEPES_FIGYELMEZTETES {
            get {
                return ResourceManager.GetString("KILEPES_FIGYELMEZTETES", resourceCulture);
            }
        }
        
        internal static string KILEPGOMB {
            get {
                return ResourceManager.GetString("KILEPGOMB", resourceCulture);
            }
        }
        
        internal static string KISERO {
            get {
                return ResourceManager.GetString("KISERO", resourceCulture);
            }
        }
        
        internal static string KISERO_CSOMAG {
            get {
                return ResourceManager.GetString("KISERO_CSOMAG", resourceCulture);
            }
        }
        
        internal static string KISERO_DOKUMENTUM_AZONOSITO {
            get {
                return ResourceManager.GetString("KISERO_DOKUMENTUM_AZONOSITO", resourceCulture);
            }
        }
        
        internal static string KIVALASZTOTT_NYOMTATO_A4 {
            get {
                return ResourceManager.GetString("KIVALASZTOTT_NYOMTATO_A4", resourceCulture);
            }
        }
        
        internal static string KIVALASZTOTT_NYOMTATO_A5 {
            get {
                return ResourceManager.GetString("KIVALASZTOTT_NYOMTATO_A5", resourceCulture);
            }
        }
        
        internal static string KOVETKEZO {
            get {
                return ResourceManager.GetString("KOVETKEZO", resourceCulture);
            }
        }
        
        internal static string KOVETKEZO_LEPES {
            get {
                return ResourceManager.GetString("KOVETKEZO_LEPES", resourceCulture);
            }
        }
        
        internal static string Kozterulet {
            get {
                return ResourceManager.GetString("Kozterulet", resourceCulture);
            }
        }
        
        internal static string KozteruletJellegCaption {
            get {
                return ResourceManager.GetString("KozteruletJellegCaption", resourceCulture);
            }
        }
        
        internal static string KozteruletJellegWatermarkContent {
            get {
                return ResourceManager.GetString("KozteruletJellegWatermarkContent", resourceCulture);
            }
        }
        
        internal static string KozteruletNevCaption {
            get {
                return ResourceManager.GetString("KozteruletNevCaption", resourceCulture);
            }
        }
        
        internal static string KozteruletNevMaximum80KarakterLehet {
            get {
                return ResourceManager.GetString("KozteruletNevMaximum80KarakterLehet", resourceCulture);
            }
        }
        
        internal static string KozteruletNevWatermarkContent {
            get {
                return ResourceManager.GetString("KozteruletNevWatermarkContent", resourceCulture);
            }
        }
        
        internal static string KOZVETITO_CSATORNA_VALASZTAS {
            get {
                return ResourceManager.GetString("KOZVETITO_CSATORNA_VALASZTAS", resourceCulture);
            }
        }
        
        internal static string KOZVETLENEFJBEKULDES {
            get {
                return ResourceManager.GetString("KOZVETLENEFJBEKULDES", resourceCulture);
            }
        }
        
        internal static string KULCSFAJL_VALASZTAS {
            get {
                return ResourceManager.GetString("KULCSFAJL_VALASZTAS", resourceCulture);
            }
        }
        
        internal static string KULD_LISTA_SORSZAM {
            get {
                return ResourceManager.GetString("KULD_LISTA_SORSZAM", resourceCulture);
            }
        }
        
        internal static string KULD_LISTA_SZALLITMANY {
            get {
                return ResourceManager.GetString("KULD_LISTA_SZALLITMANY", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_ADATAI {
            get {
                return ResourceManager.GetString("KULDEMENY_ADATAI", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_ADATOK {
            get {
                return ResourceManager.GetString("KULDEMENY_ADATOK", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_AZONOSITO {
            get {
                return ResourceManager.GetString("KULDEMENY_AZONOSITO", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_DOKUMENTUMADATOK {
            get {
                return ResourceManager.GetString("KULDEMENY_DOKUMENTUMADATOK", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_IRANYA {
            get {
                return ResourceManager.GetString("KULDEMENY_IRANYA", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_KATEGORIA {
            get {
                return ResourceManager.GetString("KULDEMENY_KATEGORIA", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_KATEGORIA_AJANDEK {
            get {
                return ResourceManager.GetString("KULDEMENY_KATEGORIA_AJANDEK", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_KATEGORIA_DOKUMENTUM {
            get {
                return ResourceManager.GetString("KULDEMENY_KATEGORIA_DOKUMENTUM", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_KATEGORIA_EGYEB {
            get {
                return ResourceManager.GetString("KULDEMENY_KATEGORIA_EGYEB", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_KATEGORIA_ELADOTTARU {
            get {
                return ResourceManager.GetString("KULDEMENY_KATEGORIA_ELADOTTARU", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_KATEGORIA_KERESKEDELMIMINTA {
            get {
                return ResourceManager.GetString("KULDEMENY_KATEGORIA_KERESKEDELMIMINTA", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_KATEGORIA_MAGYARAZAT {
            get {
                return ResourceManager.GetString("KULDEMENY_KATEGORIA_MAGYARAZAT", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_KATEGORIA_VISSZARU {
            get {
                return ResourceManager.GetString("KULDEMENY_KATEGORIA_VISSZARU", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_LISTA {
            get {
                return ResourceManager.GetString("KULDEMENY_LISTA", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_SV_KULDEMENY_ADATOK {
            get {
                return ResourceManager.GetString("KULDEMENY_SV_KULDEMENY_ADATOK", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_TORLES_MEGEROSITES {
            get {
                return ResourceManager.GetString("KULDEMENY_TORLES_MEGEROSITES", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_VAMADATOK {
            get {
                return ResourceManager.GetString("KULDEMENY_VAMADATOK", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_WIZARD_CIMADATOK {
            get {
                return ResourceManager.GetString("KULDEMENY_WIZARD_CIMADATOK", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_WIZARD_CIMIRAT_KEZELESE {
            get {
                return ResourceManager.GetString("KULDEMENY_WIZARD_CIMIRAT_KEZELESE", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_WIZARD_CIMZETT_KULDEMENYEK_SZAMA {
            get {
                return ResourceManager.GetString("KULDEMENY_WIZARD_CIMZETT_KULDEMENYEK_SZAMA", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_WIZARD_INVERZ_CSOMAG {
            get {
                return ResourceManager.GetString("KULDEMENY_WIZARD_INVERZ_CSOMAG", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_WIZARD_KSZALLITMANYBAN {
            get {
                return ResourceManager.GetString("KULDEMENY_WIZARD_KSZALLITMANYBAN", resourceCulture);
            }
        }
        
        internal static string KULDEMENY_WIZARD_UJAT_KEZD {
            get {
                return ResourceManager.GetString("KULDEMENY_WIZARD_UJAT_KEZD", resourceCulture);
            }
        }
        
        internal static string KULDEMENYADATOK {
            get {
                return ResourceManager.GetString("KULDEMENYADATOK", resourceCulture);
            }
        }
        
        internal static string KULDEMENYAZONOSITO {
            get {
                return ResourceManager.GetString("KULDEMENYAZONOSITO", resourceCulture);
            }
        }
        
        internal static string KULDEMENYEK {
            get {
                return ResourceManager.GetString("KULDEMENYEK", resourceCulture);
            }
        }
        
        internal static string KULDEMENYEK_SZAMA {
            get {
                return ResourceManager.GetString("KULDEMENYEK_SZAMA", resourceCulture);
            }
        }
        
        internal static string KuldemenyKategoriaMagyarazatMaximum45KarakterLehet {
            get {
                return ResourceManager.GetString("KuldemenyKategoriaMagyarazatMaximum45KarakterLehet", resourceCulture);
            }
        }
        
        internal static string KuldemenyKategoriaMagyarazatMegadasaKotelezo {
            get {
                return ResourceManager.GetString("KuldemenyKategoriaMagyarazatMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string KuldemenyKategoriaMegadasaKotelezo {
            get {
                return ResourceManager.GetString("KuldemenyKategoriaMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string KuldemenyTipusNemMegfelelo {
            get {
                return ResourceManager.GetString("KuldemenyTipusNemMegfelelo", resourceCulture);
            }
        }
        
        internal static string KULDES {
            get {
                return ResourceManager.GetString("KULDES", resourceCulture);
            }
        }
        
        internal static string KULDESRE_VARO_LEVELEK {
            get {
                return ResourceManager.GetString("KULDESRE_VARO_LEVELEK", resourceCulture);
            }
        }
        
        internal static string KULDEXPORTTITLE {
            get {
                return ResourceManager.GetString("KULDEXPORTTITLE", resourceCulture);
            }
        }
        
        internal static string KULDEXPTITLE {
            get {
                return ResourceManager.GetString("KULDEXPTITLE", resourceCulture);
            }
        }
        
        internal static string KULDIMPCIMKORRTITLE {
            get {
                return ResourceManager.GetString("KULDIMPCIMKORRTITLE", resourceCulture);
            }
        }
        
        internal static string KULDIMPINFO {
            get {
                return ResourceManager.GetString("KULDIMPINFO", resourceCulture);
            }
        }
        
        internal static string KULDIMPORTTITLE {
            get {
                return ResourceManager.GetString("KULDIMPORTTITLE", resourceCulture);
            }
        }
        
        internal static string KULDIMPSZERKTITLE {
            get {
                return ResourceManager.GetString("KULDIMPSZERKTITLE", resourceCulture);
            }
        }
        
        internal static string KULDIMPTITLE {
            get {
                return ResourceManager.GetString("KULDIMPTITLE", resourceCulture);
            }
        }
        
        internal static string KULDJEK_A_CIMZETTNEK_AZ_ALABBI_CIMRE_CIM {
            get {
                return ResourceManager.GetString("KULDJEK_A_CIMZETTNEK_AZ_ALABBI_CIMRE_CIM", resourceCulture);
            }
        }
        
        internal static string KULDJEK_VISSZA_A_FELADONAK_NAPOK_SZAMA {
            get {
                return ResourceManager.GetString("KULDJEK_VISSZA_A_FELADONAK_NAPOK_SZAMA", resourceCulture);
            }
        }
        
        internal static string KULDMENY_WIZARD_AUTOMATIKUS {
            get {
                return ResourceManager.GetString("KULDMENY_WIZARD_AUTOMATIKUS", resourceCulture);
            }
        }
        
        internal static string KULDMENY_WIZARD_ELOZOHOZ_ADD {
            get {
                return ResourceManager.GetString("KULDMENY_WIZARD_ELOZOHOZ_ADD", resourceCulture);
            }
        }
        
        internal static string KULDMENY_WIZARD_UGYFEL_VALASZTAS {
            get {
                return ResourceManager.GetString("KULDMENY_WIZARD_UGYFEL_VALASZTAS", resourceCulture);
            }
        }
        
        internal static string KULFOLDI_ADOALANY {
            get {
                return ResourceManager.GetString("KULFOLDI_ADOALANY", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_EFF_A_123 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_EFF_A_123", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_EFF_A_13 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_EFF_A_13", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_ENY_A_121 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_ENY_A_121", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_ENY_A_122 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_ENY_A_122", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_ENY_A_123 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_ENY_A_123", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_ENY_A_125_HAR {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_ENY_A_125_HAR", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_ENY_A_13 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_ENY_A_13", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_LEZ_A_121 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_LEZ_A_121", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_LEZ_A_122 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_LEZ_A_122", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_LEZ_A_123 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_LEZ_A_123", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_LEZ_A_13 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_LEZ_A_13", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_POT_A_121 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_POT_A_121", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_POT_A_122 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_POT_A_122", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_POT_A_123 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_POT_A_123", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_POT_A_13 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_POT_A_13", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_SKZ_A_125_HAR {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_SKZ_A_125_HAR", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_TEP_A_125_HAR {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_TEP_A_125_HAR", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_TER_A_121 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_TER_A_121", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_TER_A_122 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_TER_A_122", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_TER_A_125_HAR {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_TER_A_125_HAR", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_TEV_A_121 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_TEV_A_121", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_TEV_A_122 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_TEV_A_122", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_TOR_A_121 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_TOR_A_121", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_TOR_A_122 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_TOR_A_122", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_UVT_A_121 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_UVT_A_121", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_UVT_A_122 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_UVT_A_122", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_UVT_A_123 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_UVT_A_123", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_UVT_A_125_HAR {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_UVT_A_125_HAR", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_UVT_A_13 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_UVT_A_13", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_VNY_A_121 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_VNY_A_121", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_VNY_A_122 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_VNY_A_122", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_VNY_A_123 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_VNY_A_123", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_K_VNY_A_13 {
            get {
                return ResourceManager.GetString("KULONSZOLG_K_VNY_A_13", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_STATUS_KIVALASZTOTT {
            get {
                return ResourceManager.GetString("KULONSZOLG_STATUS_KIVALASZTOTT", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_STATUS_MEGJELENHET {
            get {
                return ResourceManager.GetString("KULONSZOLG_STATUS_MEGJELENHET", resourceCulture);
            }
        }
        
        internal static string KULONSZOLG_STATUS_TILTOTT {
            get {
                return ResourceManager.GetString("KULONSZOLG_STATUS_TILTOTT", resourceCulture);
            }
        }
        
        internal static string KULONSZOLGAUTOTOROLT {
            get {
                return ResourceManager.GetString("KULONSZOLGAUTOTOROLT", resourceCulture);
            }
        }
        
        internal static string Lang_En {
            get {
                return ResourceManager.GetString("Lang_En", resourceCulture);
            }
        }
        
        internal static string Lang_Hu {
            get {
                return ResourceManager.GetString("Lang_Hu", resourceCulture);
            }
        }
        
        internal static string LE {
            get {
                return ResourceManager.GetString("LE", resourceCulture);
            }
        }
        
        internal static string LEALLITAS_FOLYAMATBAN {
            get {
                return ResourceManager.GetString("LEALLITAS_FOLYAMATBAN", resourceCulture);
            }
        }
        
        internal static string LEGOMB {
            get {
                return ResourceManager.GetString("LEGOMB", resourceCulture);
            }
        }
        
        internal static string LEHIVAS {
            get {
                return ResourceManager.GetString("LEHIVAS", resourceCulture);
            }
        }
        
        internal static string LEHIVASOS_MEGRENDELES {
            get {
                return ResourceManager.GetString("LEHIVASOS_MEGRENDELES", resourceCulture);
            }
        }
        
        internal static string LEIRAS {
            get {
                return ResourceManager.GetString("LEIRAS", resourceCulture);
            }
        }
        
        internal static string LEKERDEZES {
            get {
                return ResourceManager.GetString("LEKERDEZES", resourceCulture);
            }
        }
        
        internal static string LEPESEK {
            get {
                return ResourceManager.GetString("LEPESEK", resourceCulture);
            }
        }
        
        internal static string LetezoCimadatokCaption {
            get {
                return ResourceManager.GetString("LetezoCimadatokCaption", resourceCulture);
            }
        }
        
        internal static string LETOLTES {
            get {
                return ResourceManager.GetString("LETOLTES", resourceCulture);
            }
        }
        
        internal static string LETOLTES_BEFEJEZVE {
            get {
                return ResourceManager.GetString("LETOLTES_BEFEJEZVE", resourceCulture);
            }
        }
        
        internal static string LETOLTES_CIMADATOK {
            get {
                return ResourceManager.GetString("LETOLTES_CIMADATOK", resourceCulture);
            }
        }
        
        internal static string LETOLTES_FULL {
            get {
                return ResourceManager.GetString("LETOLTES_FULL", resourceCulture);
            }
        }
        
        internal static string LETOLTES_HIBA {
            get {
                return ResourceManager.GetString("LETOLTES_HIBA", resourceCulture);
            }
        }
        
        internal static string LETOLTES_HULLADEKOK {
            get {
                return ResourceManager.GetString("LETOLTES_HULLADEKOK", resourceCulture);
            }
        }
        
        internal static string LETOLTES_IDOABLAKOK {
            get {
                return ResourceManager.GetString("LETOLTES_IDOABLAKOK", resourceCulture);
            }
        }
        
        internal static string LETOLTES_IRANYITOSZAMOK {
            get {
                return ResourceManager.GetString("LETOLTES_IRANYITOSZAMOK", resourceCulture);
            }
        }
        
        internal static string LETOLTES_JELLEGEK {
            get {
                return ResourceManager.GetString("LETOLTES_JELLEGEK", resourceCulture);
            }
        }
        
        internal static string LETOLTES_KORZETSZAMOK {
            get {
                return ResourceManager.GetString("LETOLTES_KORZETSZAMOK", resourceCulture);
            }
        }
        
        internal static string LETOLTES_KOZTERULETEK {
            get {
                return ResourceManager.GetString("LETOLTES_KOZTERULETEK", resourceCulture);
            }
        }
        
        internal static string LETOLTES_MEGSZAKITVA {
            get {
                return ResourceManager.GetString("LETOLTES_MEGSZAKITVA", resourceCulture);
            }
        }
        
        internal static string LETOLTES_ORSZAGOK {
            get {
                return ResourceManager.GetString("LETOLTES_ORSZAGOK", resourceCulture);
            }
        }
        
        internal static string LETOLTES_POSTATOL {
            get {
                return ResourceManager.GetString("LETOLTES_POSTATOL", resourceCulture);
            }
        }
        
        internal static string LETOLTES_SIKERTELEN {
            get {
                return ResourceManager.GetString("LETOLTES_SIKERTELEN", resourceCulture);
            }
        }
        
        internal static string LETOLTES_SZOFTVER {
            get {
                return ResourceManager.GetString("LETOLTES_SZOFTVER", resourceCulture);
            }
        }
        
        internal static string LETOLTES_UGYFEL {
            get {
                return ResourceManager.GetString("LETOLTES_UGYFEL", resourceCulture);
            }
        }
        
        internal static string LETOLTES_VALASZTASOK {
            get {
                return ResourceManager.GetString("LETOLTES_VALASZTASOK", resourceCulture);
            }
        }
        
        internal static string LETOLTES_VALUTAK {
            get {
                return ResourceManager.GetString("LETOLTES_VALUTAK", resourceCulture);
            }
        }
    }
}
