namespace Cimiratkitolto.Gui {
    internal partial class Strings {
        
        internal static string EXPORTSUCCESS {
            get {
                return Strings.ResourceManager.GetString("EXPORTSUCCESS", Strings.resourceCulture);
            }
        }
        
        internal static string EXTRAKEZ {
            get {
                return Strings.ResourceManager.GetString("EXTRAKEZ", Strings.resourceCulture);
            }
        }
        internal static string EZ_LEGYEN_AZ_ALAPERTELMEZETT_CEG {
            get {
                return Strings.ResourceManager.GetString("EZ_LEGYEN_AZ_ALAPERTELMEZETT_CEG", Strings.resourceCulture);
            }
        }

        internal static string FAJL_NYITAS_HIBA {
            get {
                return Strings.ResourceManager.GetString("FAJL_NYITAS_HIBA", Strings.resourceCulture);
            }
        }
        
        internal static string Fax {
            get {
                return Strings.ResourceManager.GetString("Fax", Strings.resourceCulture);
            }
        }
        
        internal static string FEL {
            get {
                return Strings.ResourceManager.GetString("FEL", Strings.resourceCulture);
            }
        }
        
        internal static string FELADAS_DATUM_KISEBB_HIBA {
            get {
                return Strings.ResourceManager.GetString("FELADAS_DATUM_KISEBB_HIBA", Strings.resourceCulture);
            }
        }
        
        internal static string FELADAS_DATUMA {
            get {
                return Strings.ResourceManager.GetString("FELADAS_DATUMA", Strings.resourceCulture);
            }
        }
        
        internal static string FELADASI_DIJ {
            get {
                return Strings.ResourceManager.GetString("FELADASI_DIJ", Strings.resourceCulture);
            }
        }
        
        internal static string FELADO {
            get {
                return Strings.ResourceManager.GetString("FELADO", Strings.resourceCulture);
            }
        }
        
        internal static string FELADO_EMAIL_CIM {
            get {
                return Strings.ResourceManager.GetString("FELADO_EMAIL_CIM", Strings.resourceCulture);
            }
        }
        
        internal static string FELADO_EMAIL_CIMEK {
            get {
                return Strings.ResourceManager.GetString("FELADO_EMAIL_CIMEK", Strings.resourceCulture);
            }
        }
        
        internal static string FELADOCIM {
            get {
                return Strings.ResourceManager.GetString("FELADOCIM", Strings.resourceCulture);
            }
        }
        
        internal static string FELADOEMAIL {
            get {
                return Strings.ResourceManager.GetString("FELADOEMAIL", Strings.resourceCulture);
            }
        }
        
        internal static string FELADOI_ADATOK {
            get {
                return Strings.ResourceManager.GetString("FELADOI_ADATOK", Strings.resourceCulture);
            }
        }
        
        internal static string FELADOJEGYZEK {
            get {
                return Strings.ResourceManager.GetString("FELADOJEGYZEK", Strings.resourceCulture);
            }
        }
        
        internal static string FELADOJEGYZEK_NEV {
            get {
                return Strings.ResourceManager.GetString("FELADOJEGYZEK_NEV", Strings.resourceCulture);
            }
        }
        
        internal static string FELADOK_CIMZETTEK {
            get {
                return Strings.ResourceManager.GetString("FELADOK_CIMZETTEK", Strings.resourceCulture);
            }
        }
        
        internal static string FeladoKeresesCaption {
            get {
                return Strings.ResourceManager.GetString("FeladoKeresesCaption", Strings.resourceCulture);
            }
        }
        internal static string FeladoKodCaption {
            get {
                return Strings.ResourceManager.GetString("FeladoKodCaption", Strings.resourceCulture);
            }
        }

        internal static string FELADONEV {
            get {
                return Strings.ResourceManager.GetString("FELADONEV", Strings.resourceCulture);
            }
        }

        internal static string FeladoNevCaption {
            get {
                return Strings.ResourceManager.GetString("FeladoNevCaption", Strings.resourceCulture);
            }
        }
        
        internal static string FELDOLGOZAS {
            get {
                return Strings.ResourceManager.GetString("FELDOLGOZAS", Strings.resourceCulture);
            }
        }
        
        internal static string FELGOMB {
            get {
                return Strings.ResourceManager.GetString("FELGOMB", Strings.resourceCulture);
            }
        }
        
        internal static string FELHASZNALHATO_RAGSZAM {
            get {
                return Strings.ResourceManager.GetString("FELHASZNALHATO_RAGSZAM", Strings.resourceCulture);
            }
        }
        
        internal static string FELHASZNALO_NEV {
            get {
                return Strings.ResourceManager.GetString("FELHASZNALO_NEV", Strings.resourceCulture);
            }
        }
        
        internal static string FELVEVO_HELY {
            get {
                return Strings.ResourceManager.GetString("FELVEVO_HELY", Strings.resourceCulture);
            }
        }
        
        internal static string FELVEVO_POSTAHELYEK {
            get {
                return Strings.ResourceManager.GetString("FELVEVO_POSTAHELYEK", Strings.resourceCulture);
            }
        }
        
        internal static string FELVEVOHELY {
            get {
                return Strings.ResourceManager.GetString("FELVEVOHELY", Strings.resourceCulture);
            }
        }
        
        internal static string FELVEVOHELYEK {
            get {
                return Strings.ResourceManager.GetString("FELVEVOHELYEK", Strings.resourceCulture);
            }
        }
        
        internal static string FIELDREQUIRED {
            get {
                return Strings.ResourceManager.GetString("FIELDREQUIRED", Strings.resourceCulture);
            }
        }

        internal static string FIGY_UZ_TAJEKOZTATO {
            get {
                return Strings.ResourceManager.GetString("FIGY_UZ_TAJEKOZTATO", Strings.resourceCulture);
            }
        }
        
        internal static string FIGYELMEZTETO_UZENET_BEALLITASA {
            get {
                return Strings.ResourceManager.GetString("FIGYELMEZTETO_UZENET_BEALLITASA", Strings.resourceCulture);
            }
        }
        
        internal static string FILENEVMEGADASA {
            get {
                return Strings.ResourceManager.GetString("FILENEVMEGADASA", Strings.resourceCulture);
            }
        }
        
        internal static string FIXNAPKEZB {
            get {
                return Strings.ResourceManager.GetString("FIXNAPKEZB", Strings.resourceCulture);
            }
        }
        
        internal static string FOKEPERNYO {
            get {
                return Strings.ResourceManager.GetString("FOKEPERNYO", Strings.resourceCulture);
            }
        }
        
        internal static string FOLY_EMAIL_BIZTOS_KILEP {
            get {
                return Strings.ResourceManager.GetString("FOLY_EMAIL_BIZTOS_KILEP", Strings.resourceCulture);
            }
        }
        
        internal static string FOLY_ROGZ_BIZTOS_KILEP {
            get {
                return Strings.ResourceManager.GetString("FOLY_ROGZ_BIZTOS_KILEP", Strings.resourceCulture);
            }
        }
        
        internal static string FOLYAMATBAN {
            get {
                return Strings.ResourceManager.GetString("FOLYAMATBAN", Strings.resourceCulture);
            }
        }
        
        internal static string FOLYAMATBAN_LEVO_EMAILEK {
            get {
                return Strings.ResourceManager.GetString("FOLYAMATBAN_LEVO_EMAILEK", Strings.resourceCulture);
            }
        }
        
        internal static string FOLYAMATBAN_LEVO_LETOLTESEK {
            get {
                return Strings.ResourceManager.GetString("FOLYAMATBAN_LEVO_LETOLTESEK", Strings.resourceCulture);
            }
        }
        
        internal static string Forint {
            get {
                return Strings.ResourceManager.GetString("Forint", Strings.resourceCulture);
            }
        }

        internal static string FRISSITES_ADATKOZPONTBOL {
            get {
                return Strings.ResourceManager.GetString("FRISSITES_ADATKOZPONTBOL", Strings.resourceCulture);
            }
        }
        
        internal static string FRISSITES_HELYI_KONYVTARBOL {
            get {
                return Strings.ResourceManager.GetString("FRISSITES_HELYI_KONYVTARBOL", Strings.resourceCulture);
            }
        }
        
        internal static string FRISSITES_VAN_NYITOTT_JEGYZEK_HIBA {
            get {
                return Strings.ResourceManager.GetString("FRISSITES_VAN_NYITOTT_JEGYZEK_HIBA", Strings.resourceCulture);
            }
        }
        
        internal static string FT {
            get {
                return Strings.ResourceManager.GetString("FT", Strings.resourceCulture);
            }
        }
        
        internal static string FUNKCIO_LOCKOLT {
            get {
                return Strings.ResourceManager.GetString("FUNKCIO_LOCKOLT", Strings.resourceCulture);
            }
        }
        
        internal static string GRAMM {
            get {
                return Strings.ResourceManager.GetString("GRAMM", Strings.resourceCulture);
            }
        }

        internal static string Hazszam {
            get {
                return Strings.ResourceManager.GetString("Hazszam", Strings.resourceCulture);
            }
        }

        internal static string HazszamCaption {
            get {
                return Strings.ResourceManager.GetString("HazszamCaption", Strings.resourceCulture);
            }
        }
        internal static string HazszamMaximum30KarakterLehet {
            get {
                return Strings.ResourceManager.GetString("HazszamMaximum30KarakterLehet", Strings.resourceCulture);
            }
        }

        internal static string HazszamMegadasaKotelezo {
            get {
                return Strings.ResourceManager.GetString("HazszamMegadasaKotelezo", Strings.resourceCulture);
            }
        }

        internal static string HazszamWatermarkContent {
            get {
                return Strings.ResourceManager.GetString("HazszamWatermarkContent", Strings.resourceCulture);
            }
        }

        internal static string HelyKeresesCaption {
            get {
                return Strings.ResourceManager.GetString("HelyKeresesCaption", Strings.resourceCulture);
            }
        }
        internal static string HelyKeresesWatermarkContent {
            get {
                return Strings.ResourceManager.GetString("HelyKeresesWatermarkContent", Strings.resourceCulture);
            }
        }

        internal static string HIANYZO_EMAIL_CIM {
            get {
                return Strings.ResourceManager.GetString("HIANYZO_EMAIL_CIM", Strings.resourceCulture);
            }
        }
        
        internal static string HIANYZOALAPCSOMAG {
            get {
                return Strings.ResourceManager.GetString("HIANYZOALAPCSOMAG", Strings.resourceCulture);
            }
        }
        
        internal static string HIANYZOCSERECSOMAG {
            get {
                return Strings.ResourceManager.GetString("HIANYZOCSERECSOMAG", Strings.resourceCulture);
            }
        }
        
        internal static string HIANYZOFELADOEMAIL {
            get {
                return Strings.ResourceManager.GetString("HIANYZOFELADOEMAIL", Strings.resourceCulture);
            }
        }
        
        internal static string HIBA {
            get {
                return Strings.ResourceManager.GetString("HIBA", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAEMAILBUTTON {
            get {
                return Strings.ResourceManager.GetString("HIBAEMAILBUTTON", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAINFOLABEL {
            get {
                return Strings.ResourceManager.GetString("HIBAINFOLABEL", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAJELZES {
            get {
                return Strings.ResourceManager.GetString("HIBAJELZES", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAJELZESKULDESGOMB {
            get {
                return Strings.ResourceManager.GetString("HIBAJELZESKULDESGOMB", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAJELZESTITLE {
            get {
                return Strings.ResourceManager.GetString("HIBAJELZESTITLE", Strings.resourceCulture);
            }
        }
        
        internal static string HIBALABEL {
            get {
                return Strings.ResourceManager.GetString("HIBALABEL", Strings.resourceCulture);
            }
        }

        internal static string HIBALEIRO {
            get {
                return Strings.ResourceManager.GetString("HIBALEIRO", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_EMAIL {
            get {
                return Strings.ResourceManager.GetString("HIBAS_EMAIL", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_EMAIL_CIM {
            get {
                return Strings.ResourceManager.GetString("HIBAS_EMAIL_CIM", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_EMAILEK {
            get {
                return Strings.ResourceManager.GetString("HIBAS_EMAILEK", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_IMPORT_INVERZMASOLAT_DB {
            get {
                return Strings.ResourceManager.GetString("HIBAS_IMPORT_INVERZMASOLAT_DB", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_IMPORT_MASOLAT_DB {
            get {
                return Strings.ResourceManager.GetString("HIBAS_IMPORT_MASOLAT_DB", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_JELSZO {
            get {
                return Strings.ResourceManager.GetString("HIBAS_JELSZO", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_LEVELEK {
            get {
                return Strings.ResourceManager.GetString("HIBAS_LEVELEK", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_ORZESI_IDO_40000 {
            get {
                return Strings.ResourceManager.GetString("HIBAS_ORZESI_IDO_40000", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_SOR_DB {
            get {
                return Strings.ResourceManager.GetString("HIBAS_SOR_DB", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_SZERVER {
            get {
                return Strings.ResourceManager.GetString("HIBAS_SZERVER", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAS_UJ_JELSZO {
            get {
                return Strings.ResourceManager.GetString("HIBAS_UJ_JELSZO", Strings.resourceCulture);
            }
        }
        
        internal static string HIBASCIMADAT {
            get {
                return Strings.ResourceManager.GetString("HIBASCIMADAT", Strings.resourceCulture);
            }
        }
        
        internal static string HIBASDOKUMENTUMADAT {
            get {
                return Strings.ResourceManager.GetString("HIBASDOKUMENTUMADAT", Strings.resourceCulture);
            }
        }

        internal static string HibasFaxSzam {
            get {
                return Strings.ResourceManager.GetString("HibasFaxSzam", Strings.resourceCulture);
            }
        }

        internal static string HIBASFIXNAP {
            get {
                return Strings.ResourceManager.GetString("HIBASFIXNAP", Strings.resourceCulture);
            }
        }
        
        internal static string HIBASHULLADEKKOD {
            get {
                return Strings.ResourceManager.GetString("HIBASHULLADEKKOD", Strings.resourceCulture);
            }
        }
        
        internal static string HIBASIRANYITOSZAM {
            get {
                return Strings.ResourceManager.GetString("HIBASIRANYITOSZAM", Strings.resourceCulture);
            }
        }
        
        internal static string HIBASPARTNERADAT {
            get {
                return Strings.ResourceManager.GetString("HIBASPARTNERADAT", Strings.resourceCulture);
            }
        }

        internal static string HibasTelefonszam {
            get {
                return Strings.ResourceManager.GetString("HibasTelefonszam", Strings.resourceCulture);
            }
        }

        internal static string HIBATITLE {
            get {
                return Strings.ResourceManager.GetString("HIBATITLE", Strings.resourceCulture);
            }
        }
        
        internal static string HIBAUZENET {
            get {
                return Strings.ResourceManager.GetString("HIBAUZENET", Strings.resourceCulture);
            }
        }
        
        internal static string HOMEPAGE {
            get {
                return Strings.ResourceManager.GetString("HOMEPAGE", Strings.resourceCulture);
            }
        }
        
        internal static string HONLAP {
            get {
                return Strings.ResourceManager.GetString("HONLAP", Strings.resourceCulture);
            }
        }
        
        internal static string HTML_NAGY {
            get {
                return Strings.ResourceManager.GetString("HTML_NAGY", Strings.resourceCulture);
            }
        }

        internal static string HULLADEK_OSZLOP {
            get {
                return Strings.ResourceManager.GetString("HULLADEK_OSZLOP", Strings.resourceCulture);
            }
        }
        internal static string HULLADEKSZALLITAS {
            get {
                return Strings.ResourceManager.GetString("HULLADEKSZALLITAS", Strings.resourceCulture);
            }
        }

        internal static string IDOABLAK {
            get {
                return Strings.ResourceManager.GetString("IDOABLAK", Strings.resourceCulture);
            }
        }
        
        internal static string IGEN {
            get {
                return Strings.ResourceManager.GetString("IGEN", Strings.resourceCulture);
            }
        }
        
        internal static string IGNORE {
            get {
                return Strings.ResourceManager.GetString("IGNORE", Strings.resourceCulture);
            }
        }
        
        internal static string IMPCSAKEGESZLEHET {
            get {
                return Strings.ResourceManager.GetString("IMPCSAKEGESZLEHET", Strings.resourceCulture);
            }
        }
        
        internal static string IMPCSAKEGESZLEHETTOMEGUTVENY {
            get {
                return Strings.ResourceManager.GetString("IMPCSAKEGESZLEHETTOMEGUTVENY", Strings.resourceCulture);
            }
        }
        
        internal static string IMPCSAKHAROMTIZEDESLEHET {
            get {
                return Strings.ResourceManager.GetString("IMPCSAKHAROMTIZEDESLEHET", Strings.resourceCulture);
            }
        }
        
        internal static string IMPFELDHIBA {
            get {
                return Strings.ResourceManager.GetString("IMPFELDHIBA", Strings.resourceCulture);
            }
        }
        
        internal static string IMPORT {
            get {
                return Strings.ResourceManager.GetString("IMPORT", Strings.resourceCulture);
            }
        }
        
        internal static string IMPORTALAS {
            get {
                return Strings.ResourceManager.GetString("IMPORTALAS", Strings.resourceCulture);
            }
        }
        
        internal static string ImportbanVanHibaEnnekEllenereMentsunk {
            get {
                return Strings.ResourceManager.GetString("ImportbanVanHibaEnnekEllenereMentsunk", Strings.resourceCulture);
            }
        }
        
        internal static string IMPORTGOMB {
            get {
                return Strings.ResourceManager.GetString("IMPORTGOMB", Strings.resourceCulture);
            }
        }

        internal static string IMPORTOSSZESIDOGARANCIAKERDES {
            get {
                return Strings.ResourceManager.GetString("IMPORTOSSZESIDOGARANCIAKERDES", Strings.resourceCulture);
            }
        }
        
        internal static string IMPSZERKHIANY {
            get {
                return Strings.ResourceManager.GetString("IMPSZERKHIANY", Strings.resourceCulture);
            }
        }
        
        internal static string INFO_ALAPBEALL1_LEIRAS1 {
            get {
                return Strings.ResourceManager.GetString("INFO_ALAPBEALL1_LEIRAS1", Strings.resourceCulture);
            }
        }
        
        internal static string INFO_ALAPBEALL1_LEIRAS2 {
            get {
                return Strings.ResourceManager.GetString("INFO_ALAPBEALL1_LEIRAS2", Strings.resourceCulture);
            }
        }
        
        internal static string INFO_ALAPBEALL1_LEIRAS3 {
            get {
                return Strings.ResourceManager.GetString("INFO_ALAPBEALL1_LEIRAS3", Strings.resourceCulture);
            }
        }
        
        internal static string INFO_ALAPBEALL1_LEIRAS4 {
            get {
                return Strings.ResourceManager.GetString("INFO_ALAPBEALL1_LEIRAS4", Strings.resourceCulture);
            }
        }
        
        internal static string INFO_ALAPBEALL1_LEIRAS5 {
            get {
                return Strings.ResourceManager.GetString("INFO_ALAPBEALL1_LEIRAS5", Strings.resourceCulture);
            }
        }
        
        internal static string INFO_EFJ_LEIRAS1 {
            get {
                return Strings.ResourceManager.GetString("INFO_EFJ_LEIRAS1", Strings.resourceCulture);
            }
        }
        
        internal static string INFO_EMAIL_LEIRAS1 {
            get {
                return Strings.ResourceManager.GetString("INFO_EMAIL_LEIRAS1", Strings.resourceCulture);
            }
        }
        
        internal static string INFO_EMAIL_LEIRAS2 {
            get {
                return Strings.ResourceManager.GetString("INFO_EMAIL_LEIRAS2", Strings.resourceCulture);
            }
        }
        
        internal static string INFO_TAJ_LEIRAS1 {
            get {
                return Strings.ResourceManager.GetString("INFO_TAJ_LEIRAS1", Strings.resourceCulture);
            }
        }

        internal static string INFO_TIPP {
            get {
                return Strings.ResourceManager.GetString("INFO_TIPP", Strings.resourceCulture);
            }
        }

        internal static string INFORMATION {
            get {
                return Strings.ResourceManager.GetString("INFORMATION", Strings.resourceCulture);
            }
        }
        
        internal static string INICIALIZALAS {
            get {
                return Strings.ResourceManager.GetString("INICIALIZALAS", Strings.resourceCulture);
            }
        }

        internal static string INTVALIDATIONNONNEGATIVE {
            get {
                return Strings.ResourceManager.GetString("INTVALIDATIONNONNEGATIVE", Strings.resourceCulture);
            }
        }
        
        internal static string INTVALIDATIONRES1 {
            get {
                return Strings.ResourceManager.GetString("INTVALIDATIONRES1", Strings.resourceCulture);
            }
        }
        
        internal static string INTVALIDATIONRES2 {
            get {
                return Strings.ResourceManager.GetString("INTVALIDATIONRES2", Strings.resourceCulture);
            }
        }
        
        internal static string INVALID_KISEBB_EGYNEL {
            get {
                return Strings.ResourceManager.GetString("INVALID_KISEBB_EGYNEL", Strings.resourceCulture);
            }
        }
        
        internal static string INVALID_NEM_SZAM {
            get {
                return Strings.ResourceManager.GetString("INVALID_NEM_SZAM", Strings.resourceCulture);
            }
        }
        
        internal static string INVALID_NO_VALUE {
            get {
                return Strings.ResourceManager.GetString("INVALID_NO_VALUE", Strings.resourceCulture);
            }
        }
        
        internal static string INVERZ {
            get {
                return Strings.ResourceManager.GetString("INVERZ", Strings.resourceCulture);
            }
        }
        
        internal static string INVERZ_CIMIRAT_TAJEKOZTATO_BEALLITASA {
            get {
                return Strings.ResourceManager.GetString("INVERZ_CIMIRAT_TAJEKOZTATO_BEALLITASA", Strings.resourceCulture);
            }
        }
        
        internal static string INVERZ_CIMIRAT_TIPUSA {
            get {
                return Strings.ResourceManager.GetString("INVERZ_CIMIRAT_TIPUSA", Strings.resourceCulture);
            }
        }
        
        internal static string INVERZ_KULDEMENYEK_SZAMA {
            get {
                return Strings.ResourceManager.GetString("INVERZ_KULDEMENYEK_SZAMA", Strings.resourceCulture);
            }
        }
        
        internal static string INVERZ_MASOLAT {
            get {
                return Strings.ResourceManager.GetString("INVERZ_MASOLAT", Strings.resourceCulture);
            }
        }
        
        internal static string INVERZ_VALASZ {
            get {
                return Strings.ResourceManager.GetString("INVERZ_VALASZ", Strings.resourceCulture);
            }
        }

        internal static string Iranyitoszam {
            get {
                return Strings.ResourceManager.GetString("Iranyitoszam", Strings.resourceCulture);
            }
        }
        internal static string Iranyitoszam_KERESES {
            get {
                return Strings.ResourceManager.GetString("Iranyitoszam_KERESES", Strings.resourceCulture);
            }
        }

        internal static string IranyitoszamEsTelepulesCaption {
            get {
                return Strings.ResourceManager.GetString("IranyitoszamEsTelepulesCaption", Strings.resourceCulture);
            }
        }
        internal static string IranyitoszamEsTelepulesWatermarkContent {
            get {
                return Strings.ResourceManager.GetString("IranyitoszamEsTelepulesWatermarkContent", Strings.resourceCulture);
            }
        }
        
        internal static string JAVITANDOCIM {
            get {
                return Strings.ResourceManager.GetString("JAVITANDOCIM", Strings.resourceCulture);
            }
        }
        
        internal static string JAVITOTT_SOR_DB {
            get {
                return Strings.ResourceManager.GetString("JAVITOTT_SOR_DB", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_ADATOK {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_ADATOK", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_ALAPADATAI {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_ALAPADATAI", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_BIZTOSAN_ELDOBJA {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_BIZTOSAN_ELDOBJA", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_ELDOBAS {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_ELDOBAS", Strings.resourceCulture);
            }
        }

        internal static string JEGYZEK_EXTRA_NYOMTATAS_KERDES {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_EXTRA_NYOMTATAS_KERDES", Strings.resourceCulture);
            }
        }

        internal static string JEGYZEK_FELADO_EMAIL {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_FELADO_EMAIL", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_LEZARAS {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_LEZARAS", Strings.resourceCulture);
            }
        }

        internal static string JEGYZEK_LEZARAS_HIBA_1 {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_LEZARAS_HIBA_1", Strings.resourceCulture);
            }
        }

        internal static string JEGYZEK_LEZARAS_HIBA_2 {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_LEZARAS_HIBA_2", Strings.resourceCulture);
            }
        }

        internal static string JEGYZEK_LEZARAS_HIBA_3 {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_LEZARAS_HIBA_3", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_LEZARAS_MEGEROSITES {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_LEZARAS_MEGEROSITES", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_LEZARAS_PDF {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_LEZARAS_PDF", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_NEV {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_NEV", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_NYITASA {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_NYITASA", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_NYOMTATAS {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_NYOMTATAS", Strings.resourceCulture);
            }
        }

        internal static string JEGYZEK_NYOMTATAS_KERDES {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_NYOMTATAS_KERDES", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_NYOMTATASA {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_NYOMTATASA", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_NYOMTATASA_PDF {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_NYOMTATASA_PDF", Strings.resourceCulture);
            }
        }

        internal static string JEGYZEK_OSSZESITO_NYOMTATAS_KERDES {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_OSSZESITO_NYOMTATAS_KERDES", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_TIPUS_LEHIVASOS {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_TIPUS_LEHIVASOS", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_TIPUS_NORMAL {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_TIPUS_NORMAL", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_TIPUS_POSTASZOLGALATI {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_TIPUS_POSTASZOLGALATI", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_VALTOZOTT {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_VALTOZOTT", Strings.resourceCulture);
            }
        }
        
        internal static string JEGYZEK_ZARASA_SIKERESEN_MEGTORTENT {
            get {
                return Strings.ResourceManager.GetString("JEGYZEK_ZARASA_SIKERESEN_MEGTORTENT", Strings.resourceCulture);
            }
        }

        internal static string Jelleg {
            get {
                return Strings.ResourceManager.GetString("Jelleg", Strings.resourceCulture);
            }
        }

        internal static string JELSZO {
            get {
                return Strings.ResourceManager.GetString("JELSZO", Strings.resourceCulture);
            }
        }
        
        internal static string JELSZO_CHANGED {
            get {
                return Strings.ResourceManager.GetString("JELSZO_CHANGED", Strings.resourceCulture);
            }
        }
        
        internal static string JELSZO_HOSSZ {
            get {
                return Strings.ResourceManager.GetString("JELSZO_HOSSZ", Strings.resourceCulture);
            }
        }
        
        internal static string JELSZO_MODOSITAS {
            get {
                return Strings.ResourceManager.GetString("JELSZO_MODOSITAS", Strings.resourceCulture);
            }
        }
        
        internal static string JELSZO_NEM_EGYEZIK_MEGEROSITESSEL {
            get {
                return Strings.ResourceManager.GetString("JELSZO_NEM_EGYEZIK_MEGEROSITESSEL", Strings.resourceCulture);
            }
        }
        
        internal static string JELSZO_NEM_MEGFELELO {
            get {
                return Strings.ResourceManager.GetString("JELSZO_NEM_MEGFELELO", Strings.resourceCulture);
            }
        }
        
        internal static string JELSZO_VALTOZTATAS {
            get {
                return Strings.ResourceManager.GetString("JELSZO_VALTOZTATAS", Strings.resourceCulture);
            }
        }
        
        internal static string JELSZO_VALTOZTATASA {
            get {
                return Strings.ResourceManager.GetString("JELSZO_VALTOZTATASA", Strings.resourceCulture);
            }
        }
        
        internal static string JELSZONAK_MINIMUM_KARAKTER {
            get {
                return Strings.ResourceManager.GetString("JELSZONAK_MINIMUM_KARAKTER", Strings.resourceCulture);
            }
        }
        
        internal static string K_AAA {
            get {
                return Strings.ResourceManager.GetString("K_AAA", Strings.resourceCulture);
            }
        }
        
        internal static string K_AAT {
            get {
                return Strings.ResourceManager.GetString("K_AAT", Strings.resourceCulture);
            }
        }
        
        internal static string K_ALA {
            get {
                return Strings.ResourceManager.GetString("K_ALA", Strings.resourceCulture);
            }
        }
        
        internal static string K_BER {
            get {
                return Strings.ResourceManager.GetString("K_BER", Strings.resourceCulture);
            }
        }
        
        internal static string K_DOK {
            get {
                return Strings.ResourceManager.GetString("K_DOK", Strings.resourceCulture);
            }
        }
        
        internal static string K_EFF {
            get {
                return Strings.ResourceManager.GetString("K_EFF", Strings.resourceCulture);
            }
        }
        
        internal static string K_EKE {
            get {
                return Strings.ResourceManager.GetString("K_EKE", Strings.resourceCulture);
            }
        }
        
        internal static string K_ENY {
            get {
                return Strings.ResourceManager.GetString("K_ENY", Strings.resourceCulture);
            }
        }
        
        internal static string K_ESZ {
            get {
                return Strings.ResourceManager.GetString("K_ESZ", Strings.resourceCulture);
            }
        }
        
        internal static string K_ETV {
            get {
                return Strings.ResourceManager.GetString("K_ETV", Strings.resourceCulture);
            }
        }
        
        internal static string K_EXT {
            get {
                return Strings.ResourceManager.GetString("K_EXT", Strings.resourceCulture);
            }
        }
        
        internal static string K_HUL {
            get {
                return Strings.ResourceManager.GetString("K_HUL", Strings.resourceCulture);
            }
        }
        
        internal static string K_IDO {
            get {
                return Strings.ResourceManager.GetString("K_IDO", Strings.resourceCulture);
            }
        }
        
        internal static string K_IDO1 {
            get {
                return Strings.ResourceManager.GetString("K_IDO1", Strings.resourceCulture);
            }
        }
        
        internal static string K_KNY {
            get {
                return Strings.ResourceManager.GetString("K_KNY", Strings.resourceCulture);
            }
        }
        
        internal static string K_KRF {
            get {
                return Strings.ResourceManager.GetString("K_KRF", Strings.resourceCulture);
            }
        }
        
        internal static string K_LEZ {
            get {
                return Strings.ResourceManager.GetString("K_LEZ", Strings.resourceCulture);
            }
        }
        
        internal static string K_MSZ {
            get {
                return Strings.ResourceManager.GetString("K_MSZ", Strings.resourceCulture);
            }
        }
        
        internal static string K_POT {
            get {
                return Strings.ResourceManager.GetString("K_POT", Strings.resourceCulture);
            }
        }
        
        internal static string K_PSZ {
            get {
                return Strings.ResourceManager.GetString("K_PSZ", Strings.resourceCulture);
            }
        }
        
        internal static string K_RLC {
            get {
                return Strings.ResourceManager.GetString("K_RLC", Strings.resourceCulture);
            }
        }
        
        internal static string K_SKZ {
            get {
                return Strings.ResourceManager.GetString("K_SKZ", Strings.resourceCulture);
            }
        }
        
        internal static string K_TEP {
            get {
                return Strings.ResourceManager.GetString("K_TEP", Strings.resourceCulture);
            }
        }
        
        internal static string K_TER {
            get {
                return Strings.ResourceManager.GetString("K_TER", Strings.resourceCulture);
            }
        }
        
        internal static string K_TEV {
            get {
                return Strings.ResourceManager.GetString("K_TEV", Strings.resourceCulture);
            }
        }
        
        internal static string K_TOR {
            get {
                return Strings.ResourceManager.GetString("K_TOR", Strings.resourceCulture);
            }
        }
        
        internal static string K_UVT {
            get {
                return Strings.ResourceManager.GetString("K_UVT", Strings.resourceCulture);
            }
        }
        
        internal static string K_VNY {
            get {
                return Strings.ResourceManager.GetString("K_VNY", Strings.resourceCulture);
            }
        }
        
        internal static string K_ZSK {
            get {
                return Strings.ResourceManager.GetString("K_ZSK", Strings.resourceCulture);
            }
        }
        
        internal static string KAPCSOLAT {
            get {
                return Strings.ResourceManager.GetString("KAPCSOLAT", Strings.resourceCulture);
            }
        }
        
        internal static string KAPCSOLATTARTOMOBIL {
            get {
                return Strings.ResourceManager.GetString("KAPCSOLATTARTOMOBIL", Strings.resourceCulture);
            }
        }
        
        internal static string KAPCSOLATTARTONEV {
            get {
                return Strings.ResourceManager.GetString("KAPCSOLATTARTONEV", Strings.resourceCulture);
            }
        }
        
        internal static string KAPCSOLATTARTOTELEFON {
            get {
                return Strings.ResourceManager.GetString("KAPCSOLATTARTOTELEFON", Strings.resourceCulture);
            }
        }
    }
}
