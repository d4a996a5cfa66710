namespace Cimiratkitolto.Gui {
    internal partial class Strings {
        
        internal static string UPDATE_GLOBAL {
            get {
                return ResourceManager.GetString("UPDATE_GLOBAL", resourceCulture);
            }
        }
        
        internal static string UPDATE_LOCAL {
            get {
                return ResourceManager.GetString("UPDATE_LOCAL", resourceCulture);
            }
        }
        
        internal static string URES {
            get {
                return ResourceManager.GetString("URES", resourceCulture);
            }
        }
        
        internal static string USZJELZESINFOLABEL {
            get {
                return ResourceManager.GetString("USZJELZESINFOLABEL", resourceCulture);
            }
        }
        
        internal static string USZJELZESTITLE {
            get {
                return ResourceManager.GetString("USZJELZESTITLE", resourceCulture);
            }
        }
        
        internal static string ut {
            get {
                return ResourceManager.GetString("ut", resourceCulture);
            }
        }
        
        internal static string UTANVETEL {
            get {
                return ResourceManager.GetString("UTANVETEL", resourceCulture);
            }
        }
        
        internal static string UTANVETEL_FIZETESI_MOD {
            get {
                return ResourceManager.GetString("UTANVETEL_FIZETESI_MOD", resourceCulture);
            }
        }
        
        internal static string UTANVETEL_KEZELESI_MOD {
            get {
                return ResourceManager.GetString("UTANVETEL_KEZELESI_MOD", resourceCulture);
            }
        }
        
        internal static string utca {
            get {
                return ResourceManager.GetString("utca", resourceCulture);
            }
        }
        
        internal static string UTOLSO_NAPLO {
            get {
                return ResourceManager.GetString("UTOLSO_NAPLO", resourceCulture);
            }
        }
        
        internal static string UV_FIZ_MOD_BANKI {
            get {
                return ResourceManager.GetString("UV_FIZ_MOD_BANKI", resourceCulture);
            }
        }
        
        internal static string UV_FIZ_MOD_KESZPENZ {
            get {
                return ResourceManager.GetString("UV_FIZ_MOD_KESZPENZ", resourceCulture);
            }
        }
        
        internal static string UV_KEZ_MOD_UV_AT {
            get {
                return ResourceManager.GetString("UV_KEZ_MOD_UV_AT", resourceCulture);
            }
        }
        
        internal static string UV_KEZ_MOD_UV_KP {
            get {
                return ResourceManager.GetString("UV_KEZ_MOD_UV_KP", resourceCulture);
            }
        }
        
        internal static string UZENET_SZOVEGE {
            get {
                return ResourceManager.GetString("UZENET_SZOVEGE", resourceCulture);
            }
        }
        
        internal static string UZLETI_CSOMAG {
            get {
                return ResourceManager.GetString("UZLETI_CSOMAG", resourceCulture);
            }
        }
        
        internal static string VALASSZON_MAPPAT {
            get {
                return ResourceManager.GetString("VALASSZON_MAPPAT", resourceCulture);
            }
        }
        
        internal static string VALASSZON_MEGALLAPODAST {
            get {
                return ResourceManager.GetString("VALASSZON_MEGALLAPODAST", resourceCulture);
            }
        }
        
        internal static string VALIDEMAILREQ {
            get {
                return ResourceManager.GetString("VALIDEMAILREQ", resourceCulture);
            }
        }
        
        internal static string VALIDEMAILSREQ {
            get {
                return ResourceManager.GetString("VALIDEMAILSREQ", resourceCulture);
            }
        }
        
        internal static string VALIDEUNIQ {
            get {
                return ResourceManager.GetString("VALIDEUNIQ", resourceCulture);
            }
        }
        
        internal static string VALIDPHONEREQ {
            get {
                return ResourceManager.GetString("VALIDPHONEREQ", resourceCulture);
            }
        }
        
        internal static string VALUTANEM {
            get {
                return ResourceManager.GetString("VALUTANEM", resourceCulture);
            }
        }
        
        internal static string VAMADAT {
            get {
                return ResourceManager.GetString("VAMADAT", resourceCulture);
            }
        }
        
        internal static string VAMADATOK_ARU_ERTEK {
            get {
                return ResourceManager.GetString("VAMADATOK_ARU_ERTEK", resourceCulture);
            }
        }
        
        internal static string VAMADATOK_ARU_MEGNEVEZES {
            get {
                return ResourceManager.GetString("VAMADATOK_ARU_MEGNEVEZES", resourceCulture);
            }
        }
        
        internal static string VAMADATOK_ARU_MENNYISEG {
            get {
                return ResourceManager.GetString("VAMADATOK_ARU_MENNYISEG", resourceCulture);
            }
        }
        
        internal static string VAMADATOK_ARU_MENNYISEG_EGYSEG {
            get {
                return ResourceManager.GetString("VAMADATOK_ARU_MENNYISEG_EGYSEG", resourceCulture);
            }
        }
        
        internal static string VAMADATOK_ARU_SULY {
            get {
                return ResourceManager.GetString("VAMADATOK_ARU_SULY", resourceCulture);
            }
        }
        
        internal static string VAMADATOK_ARU_SZARMAZASI_ORSZAG {
            get {
                return ResourceManager.GetString("VAMADATOK_ARU_SZARMAZASI_ORSZAG", resourceCulture);
            }
        }
        
        internal static string VAMADATOK_ARU_VAMTARIFAKOD {
            get {
                return ResourceManager.GetString("VAMADATOK_ARU_VAMTARIFAKOD", resourceCulture);
            }
        }
        
        internal static string VamadatokRogziteseNemEngedelyezett {
            get {
                return ResourceManager.GetString("VamadatokRogziteseNemEngedelyezett", resourceCulture);
            }
        }
        
        internal static string VAMERTEK {
            get {
                return ResourceManager.GetString("VAMERTEK", resourceCulture);
            }
        }
        
        internal static string VamertekRogziteseNemEngedelyezett {
            get {
                return ResourceManager.GetString("VamertekRogziteseNemEngedelyezett", resourceCulture);
            }
        }
        
        internal static string VamtarifakodHosszHiba {
            get {
                return ResourceManager.GetString("VamtarifakodHosszHiba", resourceCulture);
            }
        }
        
        internal static string VAN_MAS_BEJELNTKEZETT_FELHASZNALO {
            get {
                return ResourceManager.GetString("VAN_MAS_BEJELNTKEZETT_FELHASZNALO", resourceCulture);
            }
        }
        
        internal static string VAN_NYITOTT_JEGYZEK {
            get {
                return ResourceManager.GetString("VAN_NYITOTT_JEGYZEK", resourceCulture);
            }
        }
        
        internal static string VARAKOZAS_FAJLRA {
            get {
                return ResourceManager.GetString("VARAKOZAS_FAJLRA", resourceCulture);
            }
        }
        
        internal static string VARMENNY_A {
            get {
                return ResourceManager.GetString("VARMENNY_A", resourceCulture);
            }
        }
        
        internal static string VARMENNY_F {
            get {
                return ResourceManager.GetString("VARMENNY_F", resourceCulture);
            }
        }
        
        internal static string VARMENNY_R {
            get {
                return ResourceManager.GetString("VARMENNY_R", resourceCulture);
            }
        }
        
        internal static string VERSION {
            get {
                return ResourceManager.GetString("VERSION", resourceCulture);
            }
        }
        
        internal static string VERZIO_NEV {
            get {
                return ResourceManager.GetString("VERZIO_NEV", resourceCulture);
            }
        }
        
        internal static string VEZER {
            get {
                return ResourceManager.GetString("VEZER", resourceCulture);
            }
        }
        
        internal static string VEZER_CSOMAG {
            get {
                return ResourceManager.GetString("VEZER_CSOMAG", resourceCulture);
            }
        }
        
        internal static string VISSZA {
            get {
                return ResourceManager.GetString("VISSZA", resourceCulture);
            }
        }
        
        internal static string VISSZA_ALLITAS_MEGEROSITES {
            get {
                return ResourceManager.GetString("VISSZA_ALLITAS_MEGEROSITES", resourceCulture);
            }
        }
        
        internal static string VISSZAALLITAS_BIZTONSAGI_MASOLATBOL {
            get {
                return ResourceManager.GetString("VISSZAALLITAS_BIZTONSAGI_MASOLATBOL", resourceCulture);
            }
        }
        
        internal static string VISSZAGOMB {
            get {
                return ResourceManager.GetString("VISSZAGOMB", resourceCulture);
            }
        }
        
        internal static string VISSZAGOMBe {
            get {
                return ResourceManager.GetString("VISSZAGOMBe", resourceCulture);
            }
        }
        
        internal static string WCIKIMPORT {
            get {
                return ResourceManager.GetString("WCIKIMPORT", resourceCulture);
            }
        }
        
        internal static string XML_DOC {
            get {
                return ResourceManager.GetString("XML_DOC", resourceCulture);
            }
        }
        
        internal static string XML_DOCr {
            get {
                return ResourceManager.GetString("XML_DOCr", resourceCulture);
            }
        }
        
        internal static string YES {
            get {
                return ResourceManager.GetString("YES", resourceCulture);
            }
        }
    }
}
