namespace Cimiratkitolto.Gui {
    internal partial class Strings {
        
        internal static string PLUS_CSOMAG {
            get {
                return ResourceManager.GetString("PLUS_CSOMAG", resourceCulture);
            }
        }
        
        internal static string PLUS_INVERZ {
            get {
                return ResourceManager.GetString("PLUS_INVERZ", resourceCulture);
            }
        }
        
        internal static string PLUS_SZALLITASI_DIJ {
            get {
                return ResourceManager.GetString("PLUS_SZALLITASI_DIJ", resourceCulture);
            }
        }
        
        internal static string PLUSZ_CSERECSOMAG {
            get {
                return ResourceManager.GetString("PLUSZ_CSERECSOMAG", resourceCulture);
            }
        }
        
        internal static string PLUSZ_CSOMAG {
            get {
                return ResourceManager.GetString("PLUSZ_CSOMAG", resourceCulture);
            }
        }
        
        internal static string PLUSZ_INVERZ {
            get {
                return ResourceManager.GetString("PLUSZ_INVERZ", resourceCulture);
            }
        }
        
        internal static string PM_EMAILVAGYTELEFON_KOTELEZO {
            get {
                return ResourceManager.GetString("PM_EMAILVAGYTELEFON_KOTELEZO", resourceCulture);
            }
        }
        
        internal static string TelvoTia {
            get {
                return ResourceManager.GetString("TelvoTia", resourceCulture);
            }
        }
        
        internal static string TelvoTiaCaption {
            get {
                return ResourceManager.GetString("TelvoTiaCaption", resourceCulture);
            }
        }
        
        internal static string POSTASZOLGALATI {
            get {
                return ResourceManager.GetString("POSTASZOLGALATI", resourceCulture);
            }
        }
        
        internal static string PP_EMAILVAGYTELEFON_KOTELEZO {
            get {
                return ResourceManager.GetString("PP_EMAILVAGYTELEFON_KOTELEZO", resourceCulture);
            }
        }
        
        internal static string PROFIL {
            get {
                return ResourceManager.GetString("PROFIL", resourceCulture);
            }
        }
        
        internal static string PROMPT_DARAB {
            get {
                return ResourceManager.GetString("PROMPT_DARAB", resourceCulture);
            }
        }
        
        internal static string QR_BEALL {
            get {
                return ResourceManager.GetString("QR_BEALL", resourceCulture);
            }
        }
        
        internal static string QR_CIMIRATRA {
            get {
                return ResourceManager.GetString("QR_CIMIRATRA", resourceCulture);
            }
        }
        
        internal static string QR_FELHASZNALHATO_KARAKTEREK_OSSZES {
            get {
                return ResourceManager.GetString("QR_FELHASZNALHATO_KARAKTEREK_OSSZES", resourceCulture);
            }
        }
        
        internal static string QR_KOD {
            get {
                return ResourceManager.GetString("QR_KOD", resourceCulture);
            }
        }
        
        internal static string QR_KOD_CONTENT_LENGTH {
            get {
                return ResourceManager.GetString("QR_KOD_CONTENT_LENGTH", resourceCulture);
            }
        }
        
        internal static string QR_TARTALMA {
            get {
                return ResourceManager.GetString("QR_TARTALMA", resourceCulture);
            }
        }
        
        internal static string RAGSZAM {
            get {
                return ResourceManager.GetString("RAGSZAM", resourceCulture);
            }
        }
        
        internal static string RAGSZAM_ELFOGYOTT {
            get {
                return ResourceManager.GetString("RAGSZAM_ELFOGYOTT", resourceCulture);
            }
        }
        
        internal static string RAGSZAM_IGENY {
            get {
                return ResourceManager.GetString("RAGSZAM_IGENY", resourceCulture);
            }
        }
        
        internal static string RAGSZAM_TARTOMANYOK {
            get {
                return ResourceManager.GetString("RAGSZAM_TARTOMANYOK", resourceCulture);
            }
        }
        
        internal static string RAKLAPCSERESZAM {
            get {
                return ResourceManager.GetString("RAKLAPCSERESZAM", resourceCulture);
            }
        }
        
        internal static string REGI_JELSZO {
            get {
                return ResourceManager.GetString("REGI_JELSZO", resourceCulture);
            }
        }
        
        internal static string REGIADAT_PARNER_ERROR {
            get {
                return ResourceManager.GetString("REGIADAT_PARNER_ERROR", resourceCulture);
            }
        }
        
        internal static string REGIADATBAZISMIGRACIOJATITLE {
            get {
                return ResourceManager.GetString("REGIADATBAZISMIGRACIOJATITLE", resourceCulture);
            }
        }
        
        internal static string RENDBEN {
            get {
                return ResourceManager.GetString("RENDBEN", resourceCulture);
            }
        }
        
        internal static string RENDSZ_BESZ_ELTERO_MENNYISEG {
            get {
                return ResourceManager.GetString("RENDSZ_BESZ_ELTERO_MENNYISEG", resourceCulture);
            }
        }
        
        internal static string RENDSZ_BESZ_MEGALLAPODASSAL {
            get {
                return ResourceManager.GetString("RENDSZ_BESZ_MEGALLAPODASSAL", resourceCulture);
            }
        }
        
        internal static string RENDSZ_LEHIVAS_MEGALLAPODASSAL {
            get {
                return ResourceManager.GetString("RENDSZ_LEHIVAS_MEGALLAPODASSAL", resourceCulture);
            }
        }
        
        internal static string RETRY {
            get {
                return ResourceManager.GetString("RETRY", resourceCulture);
            }
        }
        
        internal static string ROGZIT {
            get {
                return ResourceManager.GetString("ROGZIT", resourceCulture);
            }
        }
        
        internal static string ROGZITES {
            get {
                return ResourceManager.GetString("ROGZITES", resourceCulture);
            }
        }
        
        internal static string ROVID_DB {
            get {
                return ResourceManager.GetString("ROVID_DB", resourceCulture);
            }
        }
        
        internal static string SEARCH_EXPORTDLG_TITLE {
            get {
                return ResourceManager.GetString("SEARCH_EXPORTDLG_TITLE", resourceCulture);
            }
        }
        
        internal static string SIKERESEN_ELKULDOTT_LEVELEK {
            get {
                return ResourceManager.GetString("SIKERESEN_ELKULDOTT_LEVELEK", resourceCulture);
            }
        }
        
        internal static string SIKERTELEN_LEALLAS_EMAIL {
            get {
                return ResourceManager.GetString("SIKERTELEN_LEALLAS_EMAIL", resourceCulture);
            }
        }
        
        internal static string SIKERTELEN_LEALLAS_EMAIL_HEADER {
            get {
                return ResourceManager.GetString("SIKERTELEN_LEALLAS_EMAIL_HEADER", resourceCulture);
            }
        }
        
        internal static string SMTP_MENTVE {
            get {
                return ResourceManager.GetString("SMTP_MENTVE", resourceCulture);
            }
        }
        
        internal static string SMTP_NEM_HELYES {
            get {
                return ResourceManager.GetString("SMTP_NEM_HELYES", resourceCulture);
            }
        }
        
        internal static string SMTP_NEM_MENTVE {
            get {
                return ResourceManager.GetString("SMTP_NEM_MENTVE", resourceCulture);
            }
        }
        
        internal static string SMTP_PORT {
            get {
                return ResourceManager.GetString("SMTP_PORT", resourceCulture);
            }
        }
        
        internal static string SMTP_SERVER {
            get {
                return ResourceManager.GetString("SMTP_SERVER", resourceCulture);
            }
        }
        
        internal static string Sorszam {
            get {
                return ResourceManager.GetString("Sorszam", resourceCulture);
            }
        }
        
        internal static string SSL {
            get {
                return ResourceManager.GetString("SSL", resourceCulture);
            }
        }
        
        internal static string STARTGOMB {
            get {
                return ResourceManager.GetString("STARTGOMB", resourceCulture);
            }
        }
        
        internal static string STARTING_ERROR {
            get {
                return ResourceManager.GetString("STARTING_ERROR", resourceCulture);
            }
        }
        
        internal static string STATUSZ {
            get {
                return ResourceManager.GetString("STATUSZ", resourceCulture);
            }
        }
        
        internal static string SUGO {
            get {
                return ResourceManager.GetString("SUGO", resourceCulture);
            }
        }
        
        internal static string SULYHATAR {
            get {
                return ResourceManager.GetString("SULYHATAR", resourceCulture);
            }
        }
        
        internal static string SZABAD_SZOVEG {
            get {
                return ResourceManager.GetString("SZABAD_SZOVEG", resourceCulture);
            }
        }
        
        internal static string SZALLITAS_ELOREJELZES {
            get {
                return ResourceManager.GetString("SZALLITAS_ELOREJELZES", resourceCulture);
            }
        }
        
        internal static string SZALLITAS_ELOREJELZES_GOMB {
            get {
                return ResourceManager.GetString("SZALLITAS_ELOREJELZES_GOMB", resourceCulture);
            }
        }
        
        internal static string SZALLITAS_MEGRENDELES_GOMB {
            get {
                return ResourceManager.GetString("SZALLITAS_MEGRENDELES_GOMB", resourceCulture);
            }
        }
        
        internal static string SZALLITAS_RENDELES {
            get {
                return ResourceManager.GetString("SZALLITAS_RENDELES", resourceCulture);
            }
        }
        
        internal static string SZALLITASELOREJELZES_ADATOK1 {
            get {
                return ResourceManager.GetString("SZALLITASELOREJELZES_ADATOK1", resourceCulture);
            }
        }
        
        internal static string SZALLITASELOREJELZES_ADATOK2 {
            get {
                return ResourceManager.GetString("SZALLITASELOREJELZES_ADATOK2", resourceCulture);
            }
        }
        
        internal static string SZALLITASI_DIJ {
            get {
                return ResourceManager.GetString("SZALLITASI_DIJ", resourceCulture);
            }
        }
        
        internal static string SZALLITASI_DIJ_BEALL {
            get {
                return ResourceManager.GetString("SZALLITASI_DIJ_BEALL", resourceCulture);
            }
        }
        
        internal static string SZALLITASI_DIJ_OSZLOP {
            get {
                return ResourceManager.GetString("SZALLITASI_DIJ_OSZLOP", resourceCulture);
            }
        }
        
        internal static string SZALLITASI_DIJ_TOOLTIP {
            get {
                return ResourceManager.GetString("SZALLITASI_DIJ_TOOLTIP", resourceCulture);
            }
        }
        
        internal static string SzallitasModjaCaption {
            get {
                return ResourceManager.GetString("SzallitasModjaCaption", resourceCulture);
            }
        }
        
        internal static string SzallitasModjaCsomagautomataCaption {
            get {
                return ResourceManager.GetString("SzallitasModjaCsomagautomataCaption", resourceCulture);
            }
        }
        
        internal static string SzallitasModjaHazhozKezbesitesCaption {
            get {
                return ResourceManager.GetString("SzallitasModjaHazhozKezbesitesCaption", resourceCulture);
            }
        }
        
        internal static string SzallitasModjaPostanMaradoCaption {
            get {
                return ResourceManager.GetString("SzallitasModjaPostanMaradoCaption", resourceCulture);
            }
        }
        
        internal static string SzallitasModjaTelvoTiaCaption {
            get {
                return ResourceManager.GetString("SzallitasModjaTelvoTiaCaption", resourceCulture);
            }
        }
        
        internal static string SzallitasModjaRaklaposCaption {
            get {
                return ResourceManager.GetString("SzallitasModjaRaklaposCaption", resourceCulture);
            }
        }
        
        internal static string SZALLITASRENDELES {
            get {
                return ResourceManager.GetString("SZALLITASRENDELES", resourceCulture);
            }
        }
        
        internal static string SZALLITASRENDELES_ADATOK1 {
            get {
                return ResourceManager.GetString("SZALLITASRENDELES_ADATOK1", resourceCulture);
            }
        }
        
        internal static string SZALLITASRENDELES_ADATOK2 {
            get {
                return ResourceManager.GetString("SZALLITASRENDELES_ADATOK2", resourceCulture);
            }
        }
        
        internal static string SZALLITMANY_EGYUTTES_KEZBESITESE {
            get {
                return ResourceManager.GetString("SZALLITMANY_EGYUTTES_KEZBESITESE", resourceCulture);
            }
        }
        
        internal static string SZALLITMANY_EGYUTTES_KEZELES {
            get {
                return ResourceManager.GetString("SZALLITMANY_EGYUTTES_KEZELES", resourceCulture);
            }
        }
        
        internal static string SZALLITMANY_KEDVEZMENY {
            get {
                return ResourceManager.GetString("SZALLITMANY_KEDVEZMENY", resourceCulture);
            }
        }
        
        internal static string SZALLITMANY_KEPZES {
            get {
                return ResourceManager.GetString("SZALLITMANY_KEPZES", resourceCulture);
            }
        }
        
        internal static string SZALLITMANY_LOCKOLT {
            get {
                return ResourceManager.GetString("SZALLITMANY_LOCKOLT", resourceCulture);
            }
        }
        
        internal static string SZALLITMANY_OSSZESEN {
            get {
                return ResourceManager.GetString("SZALLITMANY_OSSZESEN", resourceCulture);
            }
        }
        
        internal static string SZALLITMANY_SORSZAM {
            get {
                return ResourceManager.GetString("SZALLITMANY_SORSZAM", resourceCulture);
            }
        }
        
        internal static string SZALLITMANY_TOMEG {
            get {
                return ResourceManager.GetString("SZALLITMANY_TOMEG", resourceCulture);
            }
        }
        
        internal static string SZALLRENDSTEP1Atvetel {
            get {
                return ResourceManager.GetString("SZALLRENDSTEP1Atvetel", resourceCulture);
            }
        }
        
        internal static string SZALLRENDSTEP1Mennyiseg {
            get {
                return ResourceManager.GetString("SZALLRENDSTEP1Mennyiseg", resourceCulture);
            }
        }
        
        internal static string SZALLRENDSTEP1Muvelet {
            get {
                return ResourceManager.GetString("SZALLRENDSTEP1Muvelet", resourceCulture);
            }
        }
        
        internal static string SZALLRENDSTEP2Email {
            get {
                return ResourceManager.GetString("SZALLRENDSTEP2Email", resourceCulture);
            }
        }
        
        internal static string SZALLRENDSTEP2Felado {
            get {
                return ResourceManager.GetString("SZALLRENDSTEP2Felado", resourceCulture);
            }
        }
        
        internal static string SZALLRENDSTEP2Kapcsolattarto {
            get {
                return ResourceManager.GetString("SZALLRENDSTEP2Kapcsolattarto", resourceCulture);
            }
        }
        
        internal static string SZERKESZTES {
            get {
                return ResourceManager.GetString("SZERKESZTES", resourceCulture);
            }
        }
        
        internal static string SZERKESZTO {
            get {
                return ResourceManager.GetString("SZERKESZTO", resourceCulture);
            }
        }
        
        internal static string SzervezetNev {
            get {
                return ResourceManager.GetString("SzervezetNev", resourceCulture);
            }
        }
        
        internal static string SZOFTVER_FRISSITES_ADMINMODE {
            get {
                return ResourceManager.GetString("SZOFTVER_FRISSITES_ADMINMODE", resourceCulture);
            }
        }
        
        internal static string SZOFTVER_FRISSITES_MEGEROSITES {
            get {
                return ResourceManager.GetString("SZOFTVER_FRISSITES_MEGEROSITES", resourceCulture);
            }
        }
        
        internal static string SZOLG_BEALL_ALAPADATBOL {
            get {
                return ResourceManager.GetString("SZOLG_BEALL_ALAPADATBOL", resourceCulture);
            }
        }
        
        internal static string SZOLGALTATAS {
            get {
                return ResourceManager.GetString("SZOLGALTATAS", resourceCulture);
            }
        }
        
        internal static string SZOLGALTATASOK {
            get {
                return ResourceManager.GetString("SZOLGALTATASOK", resourceCulture);
            }
        }
        
        internal static string TA_CIMADATOK {
            get {
                return ResourceManager.GetString("TA_CIMADATOK", resourceCulture);
            }
        }
        
        internal static string TA_DIJADATOK {
            get {
                return ResourceManager.GetString("TA_DIJADATOK", resourceCulture);
            }
        }
        
        internal static string TA_RAGSZAM_TARTOMANY {
            get {
                return ResourceManager.GetString("TA_RAGSZAM_TARTOMANY", resourceCulture);
            }
        }
        
        internal static string TA_UGYFEL_ADATOK {
            get {
                return ResourceManager.GetString("TA_UGYFEL_ADATOK", resourceCulture);
            }
        }
        
        internal static string TAJEKOZTATAS {
            get {
                return ResourceManager.GetString("TAJEKOZTATAS", resourceCulture);
            }
        }
        
        internal static string TAJEKOZTATO_EMAIL {
            get {
                return ResourceManager.GetString("TAJEKOZTATO_EMAIL", resourceCulture);
            }
        }
        
        internal static string TAJEKOZTATO_EMAIL_BEALLITASA {
            get {
                return ResourceManager.GetString("TAJEKOZTATO_EMAIL_BEALLITASA", resourceCulture);
            }
        }
        
        internal static string TAJEKOZTATO_EMAIL_KULDES {
            get {
                return ResourceManager.GetString("TAJEKOZTATO_EMAIL_KULDES", resourceCulture);
            }
        }
        
        internal static string TALLOZASGOMB {
            get {
                return ResourceManager.GetString("TALLOZASGOMB", resourceCulture);
            }
        }
        
        internal static string TEKERCS_EGYMAS_ALATT {
            get {
                return ResourceManager.GetString("TEKERCS_EGYMAS_ALATT", resourceCulture);
            }
        }
        
        internal static string TEKERCS_EGYMAS_MELLETT {
            get {
                return ResourceManager.GetString("TEKERCS_EGYMAS_MELLETT", resourceCulture);
            }
        }
        
        internal static string Telefon {
            get {
                return ResourceManager.GetString("Telefon", resourceCulture);
            }
        }
        
        internal static string TELEFONSZAM {
            get {
                return ResourceManager.GetString("TELEFONSZAM", resourceCulture);
            }
        }
        
        internal static string TELEPIT {
            get {
                return ResourceManager.GetString("TELEPIT", resourceCulture);
            }
        }
        
        internal static string Telepules {
            get {
                return ResourceManager.GetString("Telepules", resourceCulture);
            }
        }
        
        internal static string TELJES_RAGSZAM {
            get {
                return ResourceManager.GetString("TELJES_RAGSZAM", resourceCulture);
            }
        }
        
        internal static string ter {
            get {
                return ResourceManager.GetString("ter", resourceCulture);
            }
        }
        
        internal static string TERTIVEVENY {
            get {
                return ResourceManager.GetString("TERTIVEVENY", resourceCulture);
            }
        }
        
        internal static string TERTIVEVENY_LAP_NYOMTATASA_KOTELEZO {
            get {
                return ResourceManager.GetString("TERTIVEVENY_LAP_NYOMTATASA_KOTELEZO", resourceCulture);
            }
        }
        
        internal static string TERTIVEVENY_NYOMTATASA {
            get {
                return ResourceManager.GetString("TERTIVEVENY_NYOMTATASA", resourceCulture);
            }
        }
        
        internal static string TEST_EMAIL {
            get {
                return ResourceManager.GetString("TEST_EMAIL", resourceCulture);
            }
        }
        
        internal static string TEST_EMAILADDRESS {
            get {
                return ResourceManager.GetString("TEST_EMAILADDRESS", resourceCulture);
            }
        }
        
        internal static string TESZT {
            get {
                return ResourceManager.GetString("TESZT", resourceCulture);
            }
        }
        
        internal static string TESZT_EMAIL_ELKULDVE {
            get {
                return ResourceManager.GetString("TESZT_EMAIL_ELKULDVE", resourceCulture);
            }
        }
        
        internal static string TESZT_EMAIL_MEGSZAKITVA {
            get {
                return ResourceManager.GetString("TESZT_EMAIL_MEGSZAKITVA", resourceCulture);
            }
        }
        
        internal static string TESZT_HIBA {
            get {
                return ResourceManager.GetString("TESZT_HIBA", resourceCulture);
            }
        }
        
        internal static string TESZT_KULDESE {
            get {
                return ResourceManager.GetString("TESZT_KULDESE", resourceCulture);
            }
        }
        
        internal static string TESZT_MEGSZAKITAS {
            get {
                return ResourceManager.GetString("TESZT_MEGSZAKITAS", resourceCulture);
            }
        }
        
        internal static string TESZT_SZOVEG {
            get {
                return ResourceManager.GetString("TESZT_SZOVEG", resourceCulture);
            }
        }
        
        internal static string TIMEVALID1 {
            get {
                return ResourceManager.GetString("TIMEVALID1", resourceCulture);
            }
        }
        
        internal static string TIMEVALIDATION1 {
            get {
                return ResourceManager.GetString("TIMEVALIDATION1", resourceCulture);
            }
        }
        
        internal static string TIMEVALIDATION2 {
            get {
                return ResourceManager.GetString("TIMEVALIDATION2", resourceCulture);
            }
        }
        
        internal static string TIMEVALIDATION3 {
            get {
                return ResourceManager.GetString("TIMEVALIDATION3", resourceCulture);
            }
        }
        
        internal static string TIMEVALIDATION4 {
            get {
                return ResourceManager.GetString("TIMEVALIDATION4", resourceCulture);
            }
        }
        
        internal static string TIMEVALIDATION5 {
            get {
                return ResourceManager.GetString("TIMEVALIDATION5", resourceCulture);
            }
        }
        
        internal static string TIMEVALIDATION6 {
            get {
                return ResourceManager.GetString("TIMEVALIDATION6", resourceCulture);
            }
        }
        
        internal static string TIMEVALIDATION7 {
            get {
                return ResourceManager.GetString("TIMEVALIDATION7", resourceCulture);
            }
        }
        
        internal static string TIPUS {
            get {
                return ResourceManager.GetString("TIPUS", resourceCulture);
            }
        }
        
        internal static string TITKOS_MASOLAT_FELADONAK {
            get {
                return ResourceManager.GetString("TITKOS_MASOLAT_FELADONAK", resourceCulture);
            }
        }
        
        internal static string TOBB_FELHASZNALO_BEALLITASOK {
            get {
                return ResourceManager.GetString("TOBB_FELHASZNALO_BEALLITASOK", resourceCulture);
            }
        }
        
        internal static string TOBB_FELHASZNALO_NEM_HOST {
            get {
                return ResourceManager.GetString("TOBB_FELHASZNALO_NEM_HOST", resourceCulture);
            }
        }
        
        internal static string TOBB_FELHASZNALO_NINCS_ENGEDELYEZVE {
            get {
                return ResourceManager.GetString("TOBB_FELHASZNALO_NINCS_ENGEDELYEZVE", resourceCulture);
            }
        }
        
        internal static string TOBB_FELHASZNALO_VAN_MAS_BEJELNTKEZETT_FELHASZNALO {
            get {
                return ResourceManager.GetString("TOBB_FELHASZNALO_VAN_MAS_BEJELNTKEZETT_FELHASZNALO", resourceCulture);
            }
        }
        
        internal static string TOBBDARABPERCIMHELY_DIJ_BEALL {
            get {
                return ResourceManager.GetString("TOBBDARABPERCIMHELY_DIJ_BEALL", resourceCulture);
            }
        }
        
        internal static string TOBBLETSZOLGALTATASOK {
            get {
                return ResourceManager.GetString("TOBBLETSZOLGALTATASOK", resourceCulture);
            }
        }
        
        internal static string TOBBLETSZOLGALTATASOK_DIJA {
            get {
                return ResourceManager.GetString("TOBBLETSZOLGALTATASOK_DIJA", resourceCulture);
            }
        }
        
        internal static string TOMEG {
            get {
                return ResourceManager.GetString("TOMEG", resourceCulture);
            }
        }
        
        internal static string TOMEG_MEGADASA_KOTELEZO {
            get {
                return ResourceManager.GetString("TOMEG_MEGADASA_KOTELEZO", resourceCulture);
            }
        }
        
        internal static string Torles {
            get {
                return ResourceManager.GetString("Torles", resourceCulture);
            }
        }
        
        internal static string TORLESGOMB {
            get {
                return ResourceManager.GetString("TORLESGOMB", resourceCulture);
            }
        }
        
        internal static string TOVABB {
            get {
                return ResourceManager.GetString("TOVABB", resourceCulture);
            }
        }
        
        internal static string TOVABBGOMB {
            get {
                return ResourceManager.GetString("TOVABBGOMB", resourceCulture);
            }
        }
        
        internal static string TV_NINCS_NYOMTATVA {
            get {
                return ResourceManager.GetString("TV_NINCS_NYOMTATVA", resourceCulture);
            }
        }
        
        internal static string TV_NYOMTATVA {
            get {
                return ResourceManager.GetString("TV_NYOMTATVA", resourceCulture);
            }
        }
        
        internal static string TV_UJRA_NYOMTATANDO {
            get {
                return ResourceManager.GetString("TV_UJRA_NYOMTATANDO", resourceCulture);
            }
        }
        
        internal static string UFRENDINFOLABEL {
            get {
                return ResourceManager.GetString("UFRENDINFOLABEL", resourceCulture);
            }
        }
        
        internal static string UFRENDJELZESTITLE {
            get {
                return ResourceManager.GetString("UFRENDJELZESTITLE", resourceCulture);
            }
        }
        
        internal static string UFRENDLABEL {
            get {
                return ResourceManager.GetString("UFRENDLABEL", resourceCulture);
            }
        }
        
        internal static string UGYF1_BEALL {
            get {
                return ResourceManager.GetString("UGYF1_BEALL", resourceCulture);
            }
        }
        
        internal static string UGYF2_BEALL {
            get {
                return ResourceManager.GetString("UGYF2_BEALL", resourceCulture);
            }
        }
        
        internal static string UGYFEL_AZONOSITO {
            get {
                return ResourceManager.GetString("UGYFEL_AZONOSITO", resourceCulture);
            }
        }
        
        internal static string UGYFEL_FAJL_MAR_LETEZO_UGYFEL {
            get {
                return ResourceManager.GetString("UGYFEL_FAJL_MAR_LETEZO_UGYFEL", resourceCulture);
            }
        }
        
        internal static string UGYFEL_FAJL_MAR_LETEZO_UGYFEL_DIFF_CODE {
            get {
                return ResourceManager.GetString("UGYFEL_FAJL_MAR_LETEZO_UGYFEL_DIFF_CODE", resourceCulture);
            }
        }
        
        internal static string UGYFEL_FAJLOK_UTVONALA {
            get {
                return ResourceManager.GetString("UGYFEL_FAJLOK_UTVONALA", resourceCulture);
            }
        }
        
        internal static string UGYFEL_NEV {
            get {
                return ResourceManager.GetString("UGYFEL_NEV", resourceCulture);
            }
        }
        
        internal static string UGYFEL_RENDELKEZES {
            get {
                return ResourceManager.GetString("UGYFEL_RENDELKEZES", resourceCulture);
            }
        }
        
        internal static string UGYFEL_VALASZTAS {
            get {
                return ResourceManager.GetString("UGYFEL_VALASZTAS", resourceCulture);
            }
        }
        
        internal static string UGYFELADAT_TORLES_MEGEROSITES {
            get {
                return ResourceManager.GetString("UGYFELADAT_TORLES_MEGEROSITES", resourceCulture);
            }
        }
        
        internal static string Ugyfeladat1 {
            get {
                return ResourceManager.GetString("Ugyfeladat1", resourceCulture);
            }
        }
        
        internal static string Ugyfeladat2 {
            get {
                return ResourceManager.GetString("Ugyfeladat2", resourceCulture);
            }
        }
        
        internal static string UgyfeladatTorles {
            get {
                return ResourceManager.GetString("UgyfeladatTorles", resourceCulture);
            }
        }
        
        internal static string UGYFELFAJL_BETOLTES_SIKERTELEN {
            get {
                return ResourceManager.GetString("UGYFELFAJL_BETOLTES_SIKERTELEN", resourceCulture);
            }
        }
        
        internal static string UGYFELFAJL_DOC {
            get {
                return ResourceManager.GetString("UGYFELFAJL_DOC", resourceCulture);
            }
        }
        
        internal static string UGYFELFAJL_UJRAINDITAS_UTAN_MSG {
            get {
                return ResourceManager.GetString("UGYFELFAJL_UJRAINDITAS_UTAN_MSG", resourceCulture);
            }
        }
        
        internal static string UGYFELFAJL_VALASZTAS {
            get {
                return ResourceManager.GetString("UGYFELFAJL_VALASZTAS", resourceCulture);
            }
        }
        
        internal static string UGYFELFAJLOK_BETOLTESE {
            get {
                return ResourceManager.GetString("UGYFELFAJLOK_BETOLTESE", resourceCulture);
            }
        }
        
        internal static string UGYFELFAJLOK_BETOLTESE_SIKERES {
            get {
                return ResourceManager.GetString("UGYFELFAJLOK_BETOLTESE_SIKERES", resourceCulture);
            }
        }
        
        internal static string UGYFELLABEL {
            get {
                return ResourceManager.GetString("UGYFELLABEL", resourceCulture);
            }
        }
        
        internal static string UGYFELREND_SZOVEGE {
            get {
                return ResourceManager.GetString("UGYFELREND_SZOVEGE", resourceCulture);
            }
        }
        
        internal static string UgyfelrendelkezesHianyzoFelado {
            get {
                return ResourceManager.GetString("UgyfelrendelkezesHianyzoFelado", resourceCulture);
            }
        }
        
        internal static string UGYFELSZOLGALATI_MEGKERESES {
            get {
                return ResourceManager.GetString("UGYFELSZOLGALATI_MEGKERESES", resourceCulture);
            }
        }
        
        internal static string UJ {
            get {
                return ResourceManager.GetString("UJ", resourceCulture);
            }
        }
        
        internal static string UJ_CEG {
            get {
                return ResourceManager.GetString("UJ_CEG", resourceCulture);
            }
        }
        
        internal static string UJ_DOKUMENTUM {
            get {
                return ResourceManager.GetString("UJ_DOKUMENTUM", resourceCulture);
            }
        }
        
        internal static string UJ_FELADOJEGYZEK_NYITASAKOR {
            get {
                return ResourceManager.GetString("UJ_FELADOJEGYZEK_NYITASAKOR", resourceCulture);
            }
        }
        
        internal static string UJ_JELSZO {
            get {
                return ResourceManager.GetString("UJ_JELSZO", resourceCulture);
            }
        }
        
        internal static string UJ_JELSZO_MEGEROSITES {
            get {
                return ResourceManager.GetString("UJ_JELSZO_MEGEROSITES", resourceCulture);
            }
        }
        
        internal static string UJ_JELSZO_MEGEROSITESE {
            get {
                return ResourceManager.GetString("UJ_JELSZO_MEGEROSITESE", resourceCulture);
            }
        }
        
        internal static string UJ_KULDEMENY {
            get {
                return ResourceManager.GetString("UJ_KULDEMENY", resourceCulture);
            }
        }
        
        internal static string UJ_KULDEMENY_ROGZITESEKOR {
            get {
                return ResourceManager.GetString("UJ_KULDEMENY_ROGZITESEKOR", resourceCulture);
            }
        }
        
        internal static string UJ_NEMZETKOZI_KULDEMENY {
            get {
                return ResourceManager.GetString("UJ_NEMZETKOZI_KULDEMENY", resourceCulture);
            }
        }
        
        internal static string UJ_ROGZITES_INDITASA {
            get {
                return ResourceManager.GetString("UJ_ROGZITES_INDITASA", resourceCulture);
            }
        }
        
        internal static string UJ_UGYFELFAJL {
            get {
                return ResourceManager.GetString("UJ_UGYFELFAJL", resourceCulture);
            }
        }
        
        internal static string UJ_VAMADAT {
            get {
                return ResourceManager.GetString("UJ_VAMADAT", resourceCulture);
            }
        }
        
        internal static string UjCim {
            get {
                return ResourceManager.GetString("UjCim", resourceCulture);
            }
        }
        
        internal static string UjCimadat {
            get {
                return ResourceManager.GetString("UjCimadat", resourceCulture);
            }
        }
        
        internal static string UjkentRogzites {
            get {
                return ResourceManager.GetString("UjkentRogzites", resourceCulture);
            }
        }
        
        internal static string UjPartner {
            get {
                return ResourceManager.GetString("UjPartner", resourceCulture);
            }
        }
        
        internal static string UJRAKULDES {
            get {
                return ResourceManager.GetString("UJRAKULDES", resourceCulture);
            }
        }
        
        internal static string UJRAKULDES_MEGEROSITES {
            get {
                return ResourceManager.GetString("UJRAKULDES_MEGEROSITES", resourceCulture);
            }
        }
        
        internal static string UJRAKULDESKOZVETLEN {
            get {
                return ResourceManager.GetString("UJRAKULDESKOZVETLEN", resourceCulture);
            }
        }
    }
}
