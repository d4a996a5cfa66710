namespace Cimiratkitolto.Gui {
    
    
    /// <summary>
    ///   A lokalizált karakterláncok eléréséhez egyéb, erősen típusos erőforrások biztosítására szolgáló osztály.
    /// </summary>
    internal partial class Strings {
        
        internal static string EDITOR_ROWS_INS_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_INS_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_ROWS_INSA_DESC {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_INSA_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_ROWS_INSA_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_INSA_TEXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_ROWS_INSA_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_INSA_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_ROWS_INSB_DESC {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_INSB_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_ROWS_INSB_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_INSB_TEXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_ROWS_INSB_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_INSB_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_RTF {
            get {
                return ResourceManager.GetString("EDITOR_RTF", resourceCulture);
            }
        }
        
        internal static string EDITOR_RTFTXT {
            get {
                return ResourceManager.GetString("EDITOR_RTFTXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_SAVEAS {
            get {
                return ResourceManager.GetString("EDITOR_SAVEAS", resourceCulture);
            }
        }
        
        internal static string EDITOR_SELECT_CELL {
            get {
                return ResourceManager.GetString("EDITOR_SELECT_CELL", resourceCulture);
            }
        }
        
        internal static string EDITOR_SELECT_COLUMN {
            get {
                return ResourceManager.GetString("EDITOR_SELECT_COLUMN", resourceCulture);
            }
        }
        
        internal static string EDITOR_SELECT_ROW {
            get {
                return ResourceManager.GetString("EDITOR_SELECT_ROW", resourceCulture);
            }
        }
        
        internal static string EDITOR_SELECT_TABLE {
            get {
                return ResourceManager.GetString("EDITOR_SELECT_TABLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_SPELLCHECK_DESC {
            get {
                return ResourceManager.GetString("EDITOR_SPELLCHECK_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_SPELLCHECK_MENU_DESC {
            get {
                return ResourceManager.GetString("EDITOR_SPELLCHECK_MENU_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_SPELLCHECK_MENU_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_SPELLCHECK_MENU_TEXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_SPELLCHECK_MENU_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_SPELLCHECK_MENU_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_SPELLCHECK_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_SPELLCHECK_TEXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_SPELLCHECK_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_SPELLCHECK_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_STRIKETHROUGH_DESC {
            get {
                return ResourceManager.GetString("EDITOR_STRIKETHROUGH_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_STRIKETHROUGH_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_STRIKETHROUGH_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_STYLES_DESC {
            get {
                return ResourceManager.GetString("EDITOR_STYLES_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_STYLES_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_STYLES_GROUP", resourceCulture);
            }
        }
        
        internal static string EDITOR_STYLES_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_STYLES_TEXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_STYLES_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_STYLES_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_SUBSCRIPT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_SUBSCRIPT_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_SUBSCRIPT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_SUBSCRIPT_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_SUPERSCRIPT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_SUPERSCRIPT_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_SUPERSCRIPT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_SUPERSCRIPT_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_SYMBOLS_DESC {
            get {
                return ResourceManager.GetString("EDITOR_SYMBOLS_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_SYMBOLS_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_SYMBOLS_GROUP", resourceCulture);
            }
        }
        
        internal static string EDITOR_SYMBOLS_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_SYMBOLS_TEXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_SYMBOLS_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_SYMBOLS_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_TABLES_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_TABLES_GROUP", resourceCulture);
            }
        }
        
        internal static string EDITOR_TEXT_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_TEXT_GROUP", resourceCulture);
            }
        }
        
        internal static string EDITOR_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_DEL_DESC {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_DEL_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_DEL_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_DEL_TEXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_DEL_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_DEL_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_GROUP", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_GROUP2 {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_GROUP2", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_PROP_DESC {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_PROP_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_PROP_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_PROP_TEXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_PROP_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_PROP_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_TEXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_TLAYOUT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_TLAYOUT_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_TOPCENTER_DESC {
            get {
                return ResourceManager.GetString("EDITOR_TOPCENTER_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_TOPCENTER_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_TOPCENTER_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_TOPLEFT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_TOPLEFT_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_TOPLEFT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_TOPLEFT_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_TOPRIGHT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_TOPRIGHT_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_TOPRIGHT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_TOPRIGHT_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_UL_DESC {
            get {
                return ResourceManager.GetString("EDITOR_UL_DESC", resourceCulture);
            }
        }
        
        internal static string EDITOR_UL_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_UL_TITLE", resourceCulture);
            }
        }
        
        internal static string EDITOR_UNDO {
            get {
                return ResourceManager.GetString("EDITOR_UNDO", resourceCulture);
            }
        }
        
        internal static string EDITOR_WORDDOC {
            get {
                return ResourceManager.GetString("EDITOR_WORDDOC", resourceCulture);
            }
        }
        
        internal static string EDITOR_WORDDOCTXT {
            get {
                return ResourceManager.GetString("EDITOR_WORDDOCTXT", resourceCulture);
            }
        }
        
        internal static string EDITOR_XAML {
            get {
                return ResourceManager.GetString("EDITOR_XAML", resourceCulture);
            }
        }
        
        internal static string EDITOR_XAMLTXT {
            get {
                return ResourceManager.GetString("EDITOR_XAMLTXT", resourceCulture);
            }
        }
        
        internal static string EF_ELINDULT {
            get {
                return ResourceManager.GetString("EF_ELINDULT", resourceCulture);
            }
        }
        
        internal static string EF_F_LEALL {
            get {
                return ResourceManager.GetString("EF_F_LEALL", resourceCulture);
            }
        }
        
        internal static string EF_FELADAT {
            get {
                return ResourceManager.GetString("EF_FELADAT", resourceCulture);
            }
        }
        
        internal static string EF_FELADAT_SMTP_ROSSZ {
            get {
                return ResourceManager.GetString("EF_FELADAT_SMTP_ROSSZ", resourceCulture);
            }
        }
        
        internal static string EF_FELADAT_VEGE {
            get {
                return ResourceManager.GetString("EF_FELADAT_VEGE", resourceCulture);
            }
        }
        
        internal static string EF_FELVEVE {
            get {
                return ResourceManager.GetString("EF_FELVEVE", resourceCulture);
            }
        }
        
        internal static string EF_HIBA {
            get {
                return ResourceManager.GetString("EF_HIBA", resourceCulture);
            }
        }
        
        internal static string EF_HIBAA {
            get {
                return ResourceManager.GetString("EF_HIBAA", resourceCulture);
            }
        }
        
        internal static string EF_HIBAS_EMAIL_KULDES {
            get {
                return ResourceManager.GetString("EF_HIBAS_EMAIL_KULDES", resourceCulture);
            }
        }
        
        internal static string EF_KULDES {
            get {
                return ResourceManager.GetString("EF_KULDES", resourceCulture);
            }
        }
        
        internal static string EF_LEALL {
            get {
                return ResourceManager.GetString("EF_LEALL", resourceCulture);
            }
        }
        
        internal static string EF_LEALLITVA {
            get {
                return ResourceManager.GetString("EF_LEALLITVA", resourceCulture);
            }
        }
        
        internal static string EF_ROGZITVE {
            get {
                return ResourceManager.GetString("EF_ROGZITVE", resourceCulture);
            }
        }
        
        internal static string EF_ROSSZ_SMTP {
            get {
                return ResourceManager.GetString("EF_ROSSZ_SMTP", resourceCulture);
            }
        }
        
        internal static string EF_SIKERESEN {
            get {
                return ResourceManager.GetString("EF_SIKERESEN", resourceCulture);
            }
        }
        
        internal static string EF_SIKERESENA {
            get {
                return ResourceManager.GetString("EF_SIKERESENA", resourceCulture);
            }
        }
        
        internal static string EF_SMTP_CHANGED {
            get {
                return ResourceManager.GetString("EF_SMTP_CHANGED", resourceCulture);
            }
        }
        
        internal static string EFELADOJEGYZEK {
            get {
                return ResourceManager.GetString("EFELADOJEGYZEK", resourceCulture);
            }
        }
        
        internal static string EFELADOJEGYZEKEMAIL {
            get {
                return ResourceManager.GetString("EFELADOJEGYZEKEMAIL", resourceCulture);
            }
        }
        
        internal static string EFELADOJEGYZEKWS {
            get {
                return ResourceManager.GetString("EFELADOJEGYZEKWS", resourceCulture);
            }
        }
        
        internal static string EFJ_AUTOMATIKUS_KULDES {
            get {
                return ResourceManager.GetString("EFJ_AUTOMATIKUS_KULDES", resourceCulture);
            }
        }
        
        internal static string EFJ_BIZONYLAT_NYOMTATAS {
            get {
                return ResourceManager.GetString("EFJ_BIZONYLAT_NYOMTATAS", resourceCulture);
            }
        }
        
        internal static string EFJ_CIMZETT_EMAIL {
            get {
                return ResourceManager.GetString("EFJ_CIMZETT_EMAIL", resourceCulture);
            }
        }
        
        internal static string EFJ_CSATORNA {
            get {
                return ResourceManager.GetString("EFJ_CSATORNA", resourceCulture);
            }
        }
        
        internal static string EFJ_CSATORNA_ADATHORDOZO {
            get {
                return ResourceManager.GetString("EFJ_CSATORNA_ADATHORDOZO", resourceCulture);
            }
        }
        
        internal static string EFJ_CSATORNA_EMAIL {
            get {
                return ResourceManager.GetString("EFJ_CSATORNA_EMAIL", resourceCulture);
            }
        }
        
        internal static string EFJ_CSATORNA_KOZVETLEN {
            get {
                return ResourceManager.GetString("EFJ_CSATORNA_KOZVETLEN", resourceCulture);
            }
        }
        
        internal static string EFJ_FELADO_EMAIL {
            get {
                return ResourceManager.GetString("EFJ_FELADO_EMAIL", resourceCulture);
            }
        }
        
        internal static string EFJ_HIBA_FELIRAT {
            get {
                return ResourceManager.GetString("EFJ_HIBA_FELIRAT", resourceCulture);
            }
        }
        
        internal static string EFJ_HIBA_TOOLTIP {
            get {
                return ResourceManager.GetString("EFJ_HIBA_TOOLTIP", resourceCulture);
            }
        }
        
        internal static string EFJ_KULDES_BEALLITASA {
            get {
                return ResourceManager.GetString("EFJ_KULDES_BEALLITASA", resourceCulture);
            }
        }
        
        internal static string EFJ_KULDES_BEALLITASOK {
            get {
                return ResourceManager.GetString("EFJ_KULDES_BEALLITASOK", resourceCulture);
            }
        }
        
        internal static string EFJ_MASOLAT_EMAIL {
            get {
                return ResourceManager.GetString("EFJ_MASOLAT_EMAIL", resourceCulture);
            }
        }
        
        internal static string EFJ_NEM_SIKERULT_LETREHOZNI {
            get {
                return ResourceManager.GetString("EFJ_NEM_SIKERULT_LETREHOZNI", resourceCulture);
            }
        }
        
        internal static string EFJ_STATUSZ {
            get {
                return ResourceManager.GetString("EFJ_STATUSZ", resourceCulture);
            }
        }
        
        internal static string EFJ_STATUSZ_ADATHORDOZORA_MENTVE {
            get {
                return ResourceManager.GetString("EFJ_STATUSZ_ADATHORDOZORA_MENTVE", resourceCulture);
            }
        }
        
        internal static string EFJ_STATUSZ_EMAIL_ELKULDVE {
            get {
                return ResourceManager.GetString("EFJ_STATUSZ_EMAIL_ELKULDVE", resourceCulture);
            }
        }
        
        internal static string EFJ_STATUSZ_EMAIL_SIKERTELEN {
            get {
                return ResourceManager.GetString("EFJ_STATUSZ_EMAIL_SIKERTELEN", resourceCulture);
            }
        }
        
        internal static string EFJ_STATUSZ_KOZVETLEN_ELKULDVE {
            get {
                return ResourceManager.GetString("EFJ_STATUSZ_KOZVETLEN_ELKULDVE", resourceCulture);
            }
        }
        
        internal static string EFJ_STATUSZ_KOZVETLEN_SIKERTELEN {
            get {
                return ResourceManager.GetString("EFJ_STATUSZ_KOZVETLEN_SIKERTELEN", resourceCulture);
            }
        }
        
        internal static string EFJ_STATUSZ_NEM_KESZULT {
            get {
                return ResourceManager.GetString("EFJ_STATUSZ_NEM_KESZULT", resourceCulture);
            }
        }
        
        internal static string EFJ_SUBJECT {
            get {
                return ResourceManager.GetString("EFJ_SUBJECT", resourceCulture);
            }
        }
        
        internal static string EFJ_TARGET_FOLDER {
            get {
                return ResourceManager.GetString("EFJ_TARGET_FOLDER", resourceCulture);
            }
        }
        
        internal static string EFJ_TARGET_FOLDER_NINCS {
            get {
                return ResourceManager.GetString("EFJ_TARGET_FOLDER_NINCS", resourceCulture);
            }
        }
        
        internal static string EGYEB {
            get {
                return ResourceManager.GetString("EGYEB", resourceCulture);
            }
        }
        
        internal static string EGYEB_BEALLITASOK {
            get {
                return ResourceManager.GetString("EGYEB_BEALLITASOK", resourceCulture);
            }
        }
        
        internal static string EGYEDI {
            get {
                return ResourceManager.GetString("EGYEDI", resourceCulture);
            }
        }
        
        internal static string EGYEDIKEZELES {
            get {
                return ResourceManager.GetString("EGYEDIKEZELES", resourceCulture);
            }
        }
        
        internal static string EJSZAKAIKEZB {
            get {
                return ResourceManager.GetString("EJSZAKAIKEZB", resourceCulture);
            }
        }
        
        internal static string ELEKTRONIKUS_FELADOJEGYZEK {
            get {
                return ResourceManager.GetString("ELEKTRONIKUS_FELADOJEGYZEK", resourceCulture);
            }
        }
        
        internal static string ELEKTRONIKUS_FELADOJEGYZEK_KESSZETESE {
            get {
                return ResourceManager.GetString("ELEKTRONIKUS_FELADOJEGYZEK_KESSZETESE", resourceCulture);
            }
        }
        
        internal static string ELKULLDOTT_EMAILEK {
            get {
                return ResourceManager.GetString("ELKULLDOTT_EMAILEK", resourceCulture);
            }
        }
        
        internal static string ELLENORZES {
            get {
                return ResourceManager.GetString("ELLENORZES", resourceCulture);
            }
        }
        
        internal static string ELONEZET {
            get {
                return ResourceManager.GetString("ELONEZET", resourceCulture);
            }
        }
        
        internal static string ELOREJELZES {
            get {
                return ResourceManager.GetString("ELOREJELZES", resourceCulture);
            }
        }
        
        internal static string ELOREJELZES_ES_MEGRENDELES {
            get {
                return ResourceManager.GetString("ELOREJELZES_ES_MEGRENDELES", resourceCulture);
            }
        }
        
        internal static string ELOREJELZES_KERDES {
            get {
                return ResourceManager.GetString("ELOREJELZES_KERDES", resourceCulture);
            }
        }
        
        internal static string ELSO_INDITAS {
            get {
                return ResourceManager.GetString("ELSO_INDITAS", resourceCulture);
            }
        }
        
        internal static string EMAIL {
            get {
                return ResourceManager.GetString("EMAIL", resourceCulture);
            }
        }
        
        internal static string EMAIL_CIM {
            get {
                return ResourceManager.GetString("EMAIL_CIM", resourceCulture);
            }
        }
        
        internal static string EMAIL_CIMEK {
            get {
                return ResourceManager.GetString("EMAIL_CIMEK", resourceCulture);
            }
        }
        
        internal static string EMAIL_CIMIRAT {
            get {
                return ResourceManager.GetString("EMAIL_CIMIRAT", resourceCulture);
            }
        }
        
        internal static string EMAIL_EFJ {
            get {
                return ResourceManager.GetString("EMAIL_EFJ", resourceCulture);
            }
        }
        
        internal static string EMAIL_KISZOLGALO_BEALLITASOK {
            get {
                return ResourceManager.GetString("EMAIL_KISZOLGALO_BEALLITASOK", resourceCulture);
            }
        }
        
        internal static string EMAIL_KULDES {
            get {
                return ResourceManager.GetString("EMAIL_KULDES", resourceCulture);
            }
        }
        
        internal static string EMAIL_KULDES_BEALLITASA {
            get {
                return ResourceManager.GetString("EMAIL_KULDES_BEALLITASA", resourceCulture);
            }
        }
        
        internal static string EMAIL_SZALLITAS_ELORE {
            get {
                return ResourceManager.GetString("EMAIL_SZALLITAS_ELORE", resourceCulture);
            }
        }
        
        internal static string EMAIL_SZALLITAS_MEGRENDELES {
            get {
                return ResourceManager.GetString("EMAIL_SZALLITAS_MEGRENDELES", resourceCulture);
            }
        }
        
        internal static string EMAIL_TAJEKOZTATO {
            get {
                return ResourceManager.GetString("EMAIL_TAJEKOZTATO", resourceCulture);
            }
        }
        
        internal static string EMAIL_TIPUS_Cimirat {
            get {
                return ResourceManager.GetString("EMAIL_TIPUS_Cimirat", resourceCulture);
            }
        }
        
        internal static string EMAIL_TIPUS_EFJ {
            get {
                return ResourceManager.GetString("EMAIL_TIPUS_EFJ", resourceCulture);
            }
        }
        
        internal static string EMAIL_TIPUS_Szallitas_elorejelzes {
            get {
                return ResourceManager.GetString("EMAIL_TIPUS_Szallitas_elorejelzes", resourceCulture);
            }
        }
        
        internal static string EMAIL_TIPUS_Szallitas_megrendeles {
            get {
                return ResourceManager.GetString("EMAIL_TIPUS_Szallitas_megrendeles", resourceCulture);
            }
        }
        
        internal static string EMAIL_TIPUS_Tajekoztato {
            get {
                return ResourceManager.GetString("EMAIL_TIPUS_Tajekoztato", resourceCulture);
            }
        }
        
        internal static string EMAILEMAIL {
            get {
                return ResourceManager.GetString("EMAILEMAIL", resourceCulture);
            }
        }
        
        internal static string EMAILERROR {
            get {
                return ResourceManager.GetString("EMAILERROR", resourceCulture);
            }
        }
        
        internal static string EMAILFELADO {
            get {
                return ResourceManager.GetString("EMAILFELADO", resourceCulture);
            }
        }
        
        internal static string EmailFolyamatban {
            get {
                return ResourceManager.GetString("EmailFolyamatban", resourceCulture);
            }
        }
        
        internal static string EMAILMASOLAT {
            get {
                return ResourceManager.GetString("EMAILMASOLAT", resourceCulture);
            }
        }
        
        internal static string EMAILMESS_CON {
            get {
                return ResourceManager.GetString("EMAILMESS_CON", resourceCulture);
            }
        }
        
        internal static string EMAILMESS_RG {
            get {
                return ResourceManager.GetString("EMAILMESS_RG", resourceCulture);
            }
        }
        
        internal static string EMAILMESS_TC {
            get {
                return ResourceManager.GetString("EMAILMESS_TC", resourceCulture);
            }
        }
        
        internal static string EMAILSETREQUIRED {
            get {
                return ResourceManager.GetString("EMAILSETREQUIRED", resourceCulture);
            }
        }
        
        internal static string EMS {
            get {
                return ResourceManager.GetString("EMS", resourceCulture);
            }
        }
        
        internal static string EMS_ALAPDIJ {
            get {
                return ResourceManager.GetString("EMS_ALAPDIJ", resourceCulture);
            }
        }
        
        internal static string EMS_ALAPDIJAK {
            get {
                return ResourceManager.GetString("EMS_ALAPDIJAK", resourceCulture);
            }
        }
        
        internal static string EMS_KULONSZOLGDIJAK {
            get {
                return ResourceManager.GetString("EMS_KULONSZOLGDIJAK", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_1_PACK {
            get {
                return ResourceManager.GetString("EMS_ZONE_1_PACK", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_1_PRINT {
            get {
                return ResourceManager.GetString("EMS_ZONE_1_PRINT", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_2_PACK {
            get {
                return ResourceManager.GetString("EMS_ZONE_2_PACK", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_2_PRINT {
            get {
                return ResourceManager.GetString("EMS_ZONE_2_PRINT", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_3_PACK {
            get {
                return ResourceManager.GetString("EMS_ZONE_3_PACK", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_3_PRINT {
            get {
                return ResourceManager.GetString("EMS_ZONE_3_PRINT", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_4_PACK {
            get {
                return ResourceManager.GetString("EMS_ZONE_4_PACK", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_4_PRINT {
            get {
                return ResourceManager.GetString("EMS_ZONE_4_PRINT", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_5_PACK {
            get {
                return ResourceManager.GetString("EMS_ZONE_5_PACK", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_5_PRINT {
            get {
                return ResourceManager.GetString("EMS_ZONE_5_PRINT", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_6_PACK {
            get {
                return ResourceManager.GetString("EMS_ZONE_6_PACK", resourceCulture);
            }
        }
        
        internal static string EMS_ZONE_6_PRINT {
            get {
                return ResourceManager.GetString("EMS_ZONE_6_PRINT", resourceCulture);
            }
        }
        
        internal static string EREDETICIM {
            get {
                return ResourceManager.GetString("EREDETICIM", resourceCulture);
            }
        }
        
        internal static string ERROR {
            get {
                return ResourceManager.GetString("ERROR", resourceCulture);
            }
        }
        
        internal static string ERTEK {
            get {
                return ResourceManager.GetString("ERTEK", resourceCulture);
            }
        }
        
        internal static string ERTEKNYILVANITAS {
            get {
                return ResourceManager.GetString("ERTEKNYILVANITAS", resourceCulture);
            }
        }
        
        internal static string ERVENYTELEN_ADATSZERKEZET {
            get {
                return ResourceManager.GetString("ERVENYTELEN_ADATSZERKEZET", resourceCulture);
            }
        }
        
        internal static string ERVENYTELEN_FAJL_FORMATUM {
            get {
                return ResourceManager.GetString("ERVENYTELEN_FAJL_FORMATUM", resourceCulture);
            }
        }
        
        internal static string ErvenytelenCimAdat {
            get {
                return ResourceManager.GetString("ErvenytelenCimAdat", resourceCulture);
            }
        }
        
        internal static string ErvenytelenPartnerAdat {
            get {
                return ResourceManager.GetString("ErvenytelenPartnerAdat", resourceCulture);
            }
        }
        
        internal static string ESEMENY {
            get {
                return ResourceManager.GetString("ESEMENY", resourceCulture);
            }
        }
        
        internal static string ESETI_BESZ {
            get {
                return ResourceManager.GetString("ESETI_BESZ", resourceCulture);
            }
        }
        
        internal static string ESETI_LEHIVAS {
            get {
                return ResourceManager.GetString("ESETI_LEHIVAS", resourceCulture);
            }
        }
        
        internal static string ESETI_MEGRENDELES_ES_ELOREJELZES {
            get {
                return ResourceManager.GetString("ESETI_MEGRENDELES_ES_ELOREJELZES", resourceCulture);
            }
        }
        
        internal static string ETIKETT_BEALLITASOK {
            get {
                return ResourceManager.GetString("ETIKETT_BEALLITASOK", resourceCulture);
            }
        }
        
        internal static string ETIKETT_BEALLITASOK_BAL {
            get {
                return ResourceManager.GetString("ETIKETT_BEALLITASOK_BAL", resourceCulture);
            }
        }
        
        internal static string ETIKETT_BEALLITASOK_JOBB {
            get {
                return ResourceManager.GetString("ETIKETT_BEALLITASOK_JOBB", resourceCulture);
            }
        }
        
        internal static string ETIPUS {
            get {
                return ResourceManager.GetString("ETIPUS", resourceCulture);
            }
        }
        
        internal static string EUP_ALAPDIJ {
            get {
                return ResourceManager.GetString("EUP_ALAPDIJ", resourceCulture);
            }
        }
        
        internal static string EUP_KULONSZOLGOK {
            get {
                return ResourceManager.GetString("EUP_KULONSZOLGOK", resourceCulture);
            }
        }
        
        internal static string EUROPA_PLUSSZ_CSOMAG {
            get {
                return ResourceManager.GetString("EUROPA_PLUSSZ_CSOMAG", resourceCulture);
            }
        }
        
        internal static string EUROPA_PLUSSZ_CSOMAG_C1 {
            get {
                return ResourceManager.GetString("EUROPA_PLUSSZ_CSOMAG_C1", resourceCulture);
            }
        }
        
        internal static string EUROPA_PLUSSZ_CSOMAG_C2 {
            get {
                return ResourceManager.GetString("EUROPA_PLUSSZ_CSOMAG_C2", resourceCulture);
            }
        }
        
        internal static string EUROPA_PLUSSZ_CSOMAG_C3 {
            get {
                return ResourceManager.GetString("EUROPA_PLUSSZ_CSOMAG_C3", resourceCulture);
            }
        }
        
        internal static string EXCEL_DOC {
            get {
                return ResourceManager.GetString("EXCEL_DOC", resourceCulture);
            }
        }
        
        internal static string EXPORT {
            get {
                return ResourceManager.GetString("EXPORT", resourceCulture);
            }
        }
        
        internal static string EXPORT_ENGEDELY_SZAMA {
            get {
                return ResourceManager.GetString("EXPORT_ENGEDELY_SZAMA", resourceCulture);
            }
        }
        
        internal static string EXPORT_IMPORT {
            get {
                return ResourceManager.GetString("EXPORT_IMPORT", resourceCulture);
            }
        }
        
        internal static string ExportEngedelySzamaMaximum10KarakterLehet {
            get {
                return ResourceManager.GetString("ExportEngedelySzamaMaximum10KarakterLehet", resourceCulture);
            }
        }
        
        internal static string EXPORTGOMB {
            get {
                return ResourceManager.GetString("EXPORTGOMB", resourceCulture);
            }
        }
        
        internal static string ExportImport {
            get {
                return ResourceManager.GetString("ExportImport", resourceCulture);
            }
        }
    }
}
