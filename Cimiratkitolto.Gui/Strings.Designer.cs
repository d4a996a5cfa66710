namespace Cimiratkitolto.Gui {
    
    
    /// <summary>
    ///   Egy olyan erősen beírt erőforrás-osztály, amely lokalizált karakterláncok stb. kereséséhez használható.
    /// </summary>
    // Az osztályt a ResGen vagy a Visual Studio hozta létre automatikusan.
    // A tagok hozzáadásához vagy eltávolításához szerkessze a .ResX fájlt, majd a ResGen a Visual Studioval
    // újbóli futtatásával vagy a ResGen újbóli futtatásával és a VS-projekt újrafordításával hozza létre újra.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal partial class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        /// <summary>
        ///   Visszaadja a(z) ResourceManager példányt, amit ez az osztály használ.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Cimiratkitolto.Gui.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   A fő feloldáshoz használt kultúratartomány felülbírálása az aktuális szálhoz tartozó jelenlegi szálak kiértékelőjének tulajdonságai számára.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static string A_FORINT_FELETT_MINDEN_B_FORINT_UTAN_C_FORINT {
            get {
                return ResourceManager.GetString("A_FORINT_FELETT_MINDEN_B_FORINT_UTAN_C_FORINT", resourceCulture);
            }
        }
        
        internal static string A_MEGADOTT_ERTEK_NEM_MEGFELELO {
            get {
                return ResourceManager.GetString("A_MEGADOTT_ERTEK_NEM_MEGFELELO", resourceCulture);
            }
        }
        
        internal static string AB_EXECPTION_FAJL_MAR_LETEZIK {
            get {
                return ResourceManager.GetString("AB_EXECPTION_FAJL_MAR_LETEZIK", resourceCulture);
            }
        }
        
        internal static string ABORT {
            get {
                return ResourceManager.GetString("ABORT", resourceCulture);
            }
        }
        
        internal static string ACimzettnekNemMagyarorszagiCimmelKellRendelkeznie {
            get {
                return ResourceManager.GetString("ACimzettnekNemMagyarorszagiCimmelKellRendelkeznie", resourceCulture);
            }
        }
        
        internal static string ADABAZIS_TORLES_CONNC {
            get {
                return ResourceManager.GetString("ADABAZIS_TORLES_CONNC", resourceCulture);
            }
        }
        
        internal static string ADATBAZIS_TORLES_SIKERTELEN {
            get {
                return ResourceManager.GetString("ADATBAZIS_TORLES_SIKERTELEN", resourceCulture);
            }
        }
        
        internal static string ADATBAZIS_TORLESE {
            get {
                return ResourceManager.GetString("ADATBAZIS_TORLESE", resourceCulture);
            }
        }
        
        internal static string ADATBAZIS_TORLESE_CONFIRM {
            get {
                return ResourceManager.GetString("ADATBAZIS_TORLESE_CONFIRM", resourceCulture);
            }
        }
        
        internal static string ADATBAZIS_TORLESE_MESSAGE {
            get {
                return ResourceManager.GetString("ADATBAZIS_TORLESE_MESSAGE", resourceCulture);
            }
        }
        
        internal static string ADATBAZIS_TORLESE_TITLE {
            get {
                return ResourceManager.GetString("ADATBAZIS_TORLESE_TITLE", resourceCulture);
            }
        }
        
        internal static string ADATKULDES {
            get {
                return ResourceManager.GetString("ADATKULDES", resourceCulture);
            }
        }
        
        internal static string ADATOK {
            get {
                return ResourceManager.GetString("ADATOK", resourceCulture);
            }
        }
        
        internal static string ADJA_MEG_A_VAMERTEKET {
            get {
                return ResourceManager.GetString("ADJA_MEG_A_VAMERTEKET", resourceCulture);
            }
        }
        
        internal static string ADokumentumAzonositoSzamHosszaMaximum32Karakterlehet {
            get {
                return ResourceManager.GetString("ADokumentumAzonositoSzamHosszaMaximum32Karakterlehet", resourceCulture);
            }
        }
        
        internal static string ADokumentumAzonositoSzamotKellAdni {
            get {
                return ResourceManager.GetString("ADokumentumAzonositoSzamotKellAdni", resourceCulture);
            }
        }
        
        internal static string ADokumentumNyomtatvanySzamHosszaMaximum2Karakterlehet {
            get {
                return ResourceManager.GetString("ADokumentumNyomtatvanySzamHosszaMaximum2Karakterlehet", resourceCulture);
            }
        }
        
        internal static string ADokumentumNyomtatvanySzamotMegKellAdni {
            get {
                return ResourceManager.GetString("ADokumentumNyomtatvanySzamotMegKellAdni", resourceCulture);
            }
        }
        
        internal static string AFeladonakMagyarorszagiCimmelKellRendelkeznie {
            get {
                return ResourceManager.GetString("AFeladonakMagyarorszagiCimmelKellRendelkeznie", resourceCulture);
            }
        }
        
        internal static string AKCIO {
            get {
                return ResourceManager.GetString("AKCIO", resourceCulture);
            }
        }
        
        internal static string AKezbesitoHelyNincsMegadva {
            get {
                return ResourceManager.GetString("AKezbesitoHelyNincsMegadva", resourceCulture);
            }
        }
        
        internal static string AKozteruletJellegMaximumHossza40KarakterLehet {
            get {
                return ResourceManager.GetString("AKozteruletJellegMaximumHossza40KarakterLehet", resourceCulture);
            }
        }
        
        internal static string AKozteruletJellegMaximumHossza80KarakterLehet {
            get {
                return ResourceManager.GetString("AKozteruletJellegMaximumHossza80KarakterLehet", resourceCulture);
            }
        }
        
        internal static string AKozteruletJellegMegadasaKotelezo {
            get {
                return ResourceManager.GetString("AKozteruletJellegMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string AKozteruletNevNincsMegadva {
            get {
                return ResourceManager.GetString("AKozteruletNevNincsMegadva", resourceCulture);
            }
        }
        
        internal static string AKTIV_CB {
            get {
                return ResourceManager.GetString("AKTIV_CB", resourceCulture);
            }
        }
        
        internal static string AKTIVACIOS_KOD_BESZERZESE {
            get {
                return ResourceManager.GetString("AKTIVACIOS_KOD_BESZERZESE", resourceCulture);
            }
        }
        
        internal static string AKTIVACIOS_KOD_PROMPT {
            get {
                return ResourceManager.GetString("AKTIVACIOS_KOD_PROMPT", resourceCulture);
            }
        }
        
        internal static string ALAP_NYOMT_BEALL {
            get {
                return ResourceManager.GetString("ALAP_NYOMT_BEALL", resourceCulture);
            }
        }
        
        internal static string ALAPBEALL_ALAPERTELMEZETTKULONSZOLGALTATASOKIMPORT {
            get {
                return ResourceManager.GetString("ALAPBEALL_ALAPERTELMEZETTKULONSZOLGALTATASOKIMPORT", resourceCulture);
            }
        }
        
        internal static string ALAPBEALL_MENTVE {
            get {
                return ResourceManager.GetString("ALAPBEALL_MENTVE", resourceCulture);
            }
        }
        
        internal static string ALAPBEALL_NEM_MENTVE {
            get {
                return ResourceManager.GetString("ALAPBEALL_NEM_MENTVE", resourceCulture);
            }
        }
        
        internal static string ALAPBEALL_NINCSEN_ELERESIUT_AUTOEXPORT {
            get {
                return ResourceManager.GetString("ALAPBEALL_NINCSEN_ELERESIUT_AUTOEXPORT", resourceCulture);
            }
        }
        
        internal static string ALAPBEALL_NINCSEN_KITERJESZTES_AUTOEXPORT {
            get {
                return ResourceManager.GetString("ALAPBEALL_NINCSEN_KITERJESZTES_AUTOEXPORT", resourceCulture);
            }
        }
        
        internal static string ALAPBEALLITASOK {
            get {
                return ResourceManager.GetString("ALAPBEALLITASOK", resourceCulture);
            }
        }
        
        internal static string ALAPBEALLITASOK_KARBANTARTASA {
            get {
                return ResourceManager.GetString("ALAPBEALLITASOK_KARBANTARTASA", resourceCulture);
            }
        }
        
        internal static string ALAPDIJ {
            get {
                return ResourceManager.GetString("ALAPDIJ", resourceCulture);
            }
        }
        
        internal static string ALAPERTELMEZETT_NYOMTATO_A4 {
            get {
                return ResourceManager.GetString("ALAPERTELMEZETT_NYOMTATO_A4", resourceCulture);
            }
        }
        
        internal static string ALAPERTELMEZETT_NYOMTATO_A5 {
            get {
                return ResourceManager.GetString("ALAPERTELMEZETT_NYOMTATO_A5", resourceCulture);
            }
        }
        
        internal static string ALAPERTELMEZETT_NYOMTATO_BEALLITASOK {
            get {
                return ResourceManager.GetString("ALAPERTELMEZETT_NYOMTATO_BEALLITASOK", resourceCulture);
            }
        }
        
        internal static string ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_A4 {
            get {
                return ResourceManager.GetString("ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_A4", resourceCulture);
            }
        }
        
        internal static string ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_A5 {
            get {
                return ResourceManager.GetString("ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_A5", resourceCulture);
            }
        }
        
        internal static string ALAPERTELMEZETT_NYOMTATO_HASZNALATA {
            get {
                return ResourceManager.GetString("ALAPERTELMEZETT_NYOMTATO_HASZNALATA", resourceCulture);
            }
        }
        
        internal static string ALAPSZOLGALTATAS {
            get {
                return ResourceManager.GetString("ALAPSZOLGALTATAS", resourceCulture);
            }
        }
        
        internal static string ALERT {
            get {
                return ResourceManager.GetString("ALERT", resourceCulture);
            }
        }
        
        internal static string ALL_FILES {
            get {
                return ResourceManager.GetString("ALL_FILES", resourceCulture);
            }
        }
        
        internal static string ALLOMANYSZERKEZETGOMB {
            get {
                return ResourceManager.GetString("ALLOMANYSZERKEZETGOMB", resourceCulture);
            }
        }
        
        internal static string ANettoTomegMennyisegiEgysegNemMegfelelo {
            get {
                return ResourceManager.GetString("ANettoTomegMennyisegiEgysegNemMegfelelo", resourceCulture);
            }
        }
        
        internal static string ANyomtatvanySzamCsakSzamlehet {
            get {
                return ResourceManager.GetString("ANyomtatvanySzamCsakSzamlehet", resourceCulture);
            }
        }
        
        internal static string ANyomtatvanySzamMaximum2Karakterlehet {
            get {
                return ResourceManager.GetString("ANyomtatvanySzamMaximum2Karakterlehet", resourceCulture);
            }
        }
        
        internal static string ARCHIV_ALLOMANY_UTVONALA {
            get {
                return ResourceManager.GetString("ARCHIV_ALLOMANY_UTVONALA", resourceCulture);
            }
        }
        
        internal static string ARCHIVALAS {
            get {
                return ResourceManager.GetString("ARCHIVALAS", resourceCulture);
            }
        }
        
        internal static string ARCHIVALAS_SIKERESS {
            get {
                return ResourceManager.GetString("ARCHIVALAS_SIKERESS", resourceCulture);
            }
        }
        
        internal static string ARCHIVALASFIGYELMEZTETES {
            get {
                return ResourceManager.GetString("ARCHIVALASFIGYELMEZTETES", resourceCulture);
            }
        }
        
        internal static string ARCHIVALASTITLE {
            get {
                return ResourceManager.GetString("ARCHIVALASTITLE", resourceCulture);
            }
        }
        
        internal static string ARCHIVDATUM {
            get {
                return ResourceManager.GetString("ARCHIVDATUM", resourceCulture);
            }
        }
        
        internal static string ARCHIVE_HIBA {
            get {
                return ResourceManager.GetString("ARCHIVE_HIBA", resourceCulture);
            }
        }
        
        internal static string ARCHWRITE_ERROR {
            get {
                return ResourceManager.GetString("ARCHWRITE_ERROR", resourceCulture);
            }
        }
        
        internal static string ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre {
            get {
                return ResourceManager.GetString("ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre", resourceCulture);
            }
        }
        
        internal static string ARogzitettVamadatokErtekeNemEgyenloAMegadottVamertek {
            get {
                return ResourceManager.GetString("ARogzitettVamadatokErtekeNemEgyenloAMegadottVamertek", resourceCulture);
            }
        }
        
        internal static string ARUFIZETES {
            get {
                return ResourceManager.GetString("ARUFIZETES", resourceCulture);
            }
        }
        
        internal static string ARUFIZETES_DIJ_OSSZESEN {
            get {
                return ResourceManager.GetString("ARUFIZETES_DIJ_OSSZESEN", resourceCulture);
            }
        }
        
        internal static string ArufizetestARendszerNemKezeli {
            get {
                return ResourceManager.GetString("ArufizetestARendszerNemKezeli", resourceCulture);
            }
        }
        
        internal static string ASzarmazasiOrszagMaximum2KarakterLehet {
            get {
                return ResourceManager.GetString("ASzarmazasiOrszagMaximum2KarakterLehet", resourceCulture);
            }
        }
        
        internal static string ASzervezetNevMaximum120KarakterLehet {
            get {
                return ResourceManager.GetString("ASzervezetNevMaximum120KarakterLehet", resourceCulture);
            }
        }
        
        internal static string ATelepulesMaximum64KarakterLehet {
            get {
                return ResourceManager.GetString("ATelepulesMaximum64KarakterLehet", resourceCulture);
            }
        }
        
        internal static string ATelepulesMinimum2KaraketerLegyen {
            get {
                return ResourceManager.GetString("ATelepulesMinimum2KaraketerLegyen", resourceCulture);
            }
        }
        
        internal static string ATelepulesNincsMegadva {
            get {
                return ResourceManager.GetString("ATelepulesNincsMegadva", resourceCulture);
            }
        }
        
        internal static string ATVETELDATUM {
            get {
                return ResourceManager.GetString("ATVETELDATUM", resourceCulture);
            }
        }
        
        internal static string ATVETELIDOPONT {
            get {
                return ResourceManager.GetString("ATVETELIDOPONT", resourceCulture);
            }
        }
        
        internal static string AUTO_IMP_FILE_FAILED {
            get {
                return ResourceManager.GetString("AUTO_IMP_FILE_FAILED", resourceCulture);
            }
        }
        
        internal static string AUTO_IMP_FILE_READ_ERROR {
            get {
                return ResourceManager.GetString("AUTO_IMP_FILE_READ_ERROR", resourceCulture);
            }
        }
        
        internal static string AUTO_IMP_FILE_START {
            get {
                return ResourceManager.GetString("AUTO_IMP_FILE_START", resourceCulture);
            }
        }
        
        internal static string AUTO_IMP_FILE_SUCCESS {
            get {
                return ResourceManager.GetString("AUTO_IMP_FILE_SUCCESS", resourceCulture);
            }
        }
        
        internal static string AUTO_IMP_MAPPA_ELLENORZES {
            get {
                return ResourceManager.GetString("AUTO_IMP_MAPPA_ELLENORZES", resourceCulture);
            }
        }
        
        internal static string AUTO_IMP_PRINT_START {
            get {
                return ResourceManager.GetString("AUTO_IMP_PRINT_START", resourceCulture);
            }
        }
        
        internal static string AUTO_IMP_START {
            get {
                return ResourceManager.GetString("AUTO_IMP_START", resourceCulture);
            }
        }
        
        internal static string AUTO_IMP_STOP {
            get {
                return ResourceManager.GetString("AUTO_IMP_STOP", resourceCulture);
            }
        }
        
        internal static string AUTO_IMPORT {
            get {
                return ResourceManager.GetString("AUTO_IMPORT", resourceCulture);
            }
        }
        
        internal static string AUTO_IMPORT_BEM_KONYVT {
            get {
                return ResourceManager.GetString("AUTO_IMPORT_BEM_KONYVT", resourceCulture);
            }
        }
        
        internal static string AUTO_IMPORT_BETOLTES {
            get {
                return ResourceManager.GetString("AUTO_IMPORT_BETOLTES", resourceCulture);
            }
        }
        
        internal static string AUTO_IMPORT_FAJL_IMPORT {
            get {
                return ResourceManager.GetString("AUTO_IMPORT_FAJL_IMPORT", resourceCulture);
            }
        }
        
        internal static string AUTO_IMPORT_FELADOJEGYZEK {
            get {
                return ResourceManager.GetString("AUTO_IMPORT_FELADOJEGYZEK", resourceCulture);
            }
        }
        
        internal static string AUTO_IMPORT_HIBA_KONYVT {
            get {
                return ResourceManager.GetString("AUTO_IMPORT_HIBA_KONYVT", resourceCulture);
            }
        }
        
        internal static string AUTO_IMPORT_IMPORTALT {
            get {
                return ResourceManager.GetString("AUTO_IMPORT_IMPORTALT", resourceCulture);
            }
        }
        
        internal static string AUTO_IMPORT_JAVITOTT {
            get {
                return ResourceManager.GetString("AUTO_IMPORT_JAVITOTT", resourceCulture);
            }
        }
        
        internal static string AUTO_IMPORT_KIM_KONYVT {
            get {
                return ResourceManager.GetString("AUTO_IMPORT_KIM_KONYVT", resourceCulture);
            }
        }
        
        internal static string AUTO_IMPORT_TOROLT {
            get {
                return ResourceManager.GetString("AUTO_IMPORT_TOROLT", resourceCulture);
            }
        }
        
        internal static string AUTO_JEGYZEK_EXPORT {
            get {
                return ResourceManager.GetString("AUTO_JEGYZEK_EXPORT", resourceCulture);
            }
        }
        
        internal static string AUTO_JEGYZEK_EXPORT_MAPPA {
            get {
                return ResourceManager.GetString("AUTO_JEGYZEK_EXPORT_MAPPA", resourceCulture);
            }
        }
        
        internal static string AUTO_MENTES_ADMINMODE {
            get {
                return ResourceManager.GetString("AUTO_MENTES_ADMINMODE", resourceCulture);
            }
        }
        
        internal static string AUTO_TOMEG_BEALL {
            get {
                return ResourceManager.GetString("AUTO_TOMEG_BEALL", resourceCulture);
            }
        }
        
        internal static string AUTOMATIKUS {
            get {
                return ResourceManager.GetString("AUTOMATIKUS", resourceCulture);
            }
        }
        
        internal static string AUTOMATIKUS_NYOMTATAS {
            get {
                return ResourceManager.GetString("AUTOMATIKUS_NYOMTATAS", resourceCulture);
            }
        }
        
        internal static string AUTOMATIKUS_NYOMTATAS_BCR {
            get {
                return ResourceManager.GetString("AUTOMATIKUS_NYOMTATAS_BCR", resourceCulture);
            }
        }
        
        internal static string AUTOMATIKUS_NYOMTATAS_BEALLITASOK {
            get {
                return ResourceManager.GetString("AUTOMATIKUS_NYOMTATAS_BEALLITASOK", resourceCulture);
            }
        }
        
        internal static string AUTOMATIKUS_NYOMTATAS_FELADAS_OSSZESITO {
            get {
                return ResourceManager.GetString("AUTOMATIKUS_NYOMTATAS_FELADAS_OSSZESITO", resourceCulture);
            }
        }
        
        internal static string AUTOMATIKUS_NYOMTATAS_FELADOJEGYZEK {
            get {
                return ResourceManager.GetString("AUTOMATIKUS_NYOMTATAS_FELADOJEGYZEK", resourceCulture);
            }
        }
        
        internal static string AUTOMATIKUS_NYOMTATAS_RAKLAPOS {
            get {
                return ResourceManager.GetString("AUTOMATIKUS_NYOMTATAS_RAKLAPOS", resourceCulture);
            }
        }
        
        internal static string AUTOMATIKUS_TOMEG {
            get {
                return ResourceManager.GetString("AUTOMATIKUS_TOMEG", resourceCulture);
            }
        }
        
        internal static string AValutanemMegadasaKotelezo {
            get {
                return ResourceManager.GetString("AValutanemMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string AVamadatokOsszesitettTomegeModositvaLettAzOssztomegre {
            get {
                return ResourceManager.GetString("AVamadatokOsszesitettTomegeModositvaLettAzOssztomegre", resourceCulture);
            }
        }
        
        internal static string AVamadatokOsszesitettTomegeNemLehetNagyobbAKuldemenySulyanal {
            get {
                return ResourceManager.GetString("AVamadatokOsszesitettTomegeNemLehetNagyobbAKuldemenySulyanal", resourceCulture);
            }
        }
        
        internal static string AVamertekHosszaMaximum9KarakterLehet {
            get {
                return ResourceManager.GetString("AVamertekHosszaMaximum9KarakterLehet", resourceCulture);
            }
        }
        
        internal static string AVamertekMegadasaKotelezo {
            get {
                return ResourceManager.GetString("AVamertekMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string AVamertekNemMegfelelo {
            get {
                return ResourceManager.GetString("AVamertekNemMegfelelo", resourceCulture);
            }
        }
        
        internal static string AVamTarifakodMaximum10KarakterLehet {
            get {
                return ResourceManager.GetString("AVamTarifakodMaximum10KarakterLehet", resourceCulture);
            }
        }
        
        internal static string AzAruErtekNemMegfelelo {
            get {
                return ResourceManager.GetString("AzAruErtekNemMegfelelo", resourceCulture);
            }
        }
        
        internal static string AzAruMegnevezeseMaximum50KarakterLehet {
            get {
                return ResourceManager.GetString("AzAruMegnevezeseMaximum50KarakterLehet", resourceCulture);
            }
        }
        
        internal static string AzAruMegnevezesenekMegadasaKotelezo {
            get {
                return ResourceManager.GetString("AzAruMegnevezesenekMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string AzAruMennyisegEgysegeMaximum20KarakterLehet {
            get {
                return ResourceManager.GetString("AzAruMennyisegEgysegeMaximum20KarakterLehet", resourceCulture);
            }
        }
        
        internal static string AzAruMennyisegEgysegenekMegadasaKotelezo {
            get {
                return ResourceManager.GetString("AzAruMennyisegEgysegenekMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string AzAruMennyisegNemMegfelelo {
            get {
                return ResourceManager.GetString("AzAruMennyisegNemMegfelelo", resourceCulture);
            }
        }
        
        internal static string AzEmailCimMaximum128Lehet {
            get {
                return ResourceManager.GetString("AzEmailCimMaximum128Lehet", resourceCulture);
            }
        }
        
        internal static string AzIranyitoszamMaximum10KarakterLehet {
            get {
                return ResourceManager.GetString("AzIranyitoszamMaximum10KarakterLehet", resourceCulture);
            }
        }
        
        internal static string AzIranyitoszamNincsMegadva {
            get {
                return ResourceManager.GetString("AzIranyitoszamNincsMegadva", resourceCulture);
            }
        }
        
        internal static string AZONOSITAS_SZUKSEGES {
            get {
                return ResourceManager.GetString("AZONOSITAS_SZUKSEGES", resourceCulture);
            }
        }
        
        internal static string AZONOSITO {
            get {
                return ResourceManager.GetString("AZONOSITO", resourceCulture);
            }
        }
        
        internal static string AzOrszagKodNemMegfelelo {
            get {
                return ResourceManager.GetString("AzOrszagKodNemMegfelelo", resourceCulture);
            }
        }
        
        internal static string AzOrszagMegadasaKotelezo {
            get {
                return ResourceManager.GetString("AzOrszagMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string AzUgyfeladat1MAximum40KaraketerLehet {
            get {
                return ResourceManager.GetString("AzUgyfeladat1MAximum40KaraketerLehet", resourceCulture);
            }
        }
        
        internal static string AzUgyfeladat2MAximum40KaraketerLehet {
            get {
                return ResourceManager.GetString("AzUgyfeladat2MAximum40KaraketerLehet", resourceCulture);
            }
        }
        
        internal static string AzUgyfeladatNemTartalmazhatSpecialisKaraktereket {
            get {
                return ResourceManager.GetString("AzUgyfeladatNemTartalmazhatSpecialisKaraktereket", resourceCulture);
            }
        }
        
        internal static string AzVamertekMezoCsakEgeszSzamotTartalmazhat {
            get {
                return ResourceManager.GetString("AzVamertekMezoCsakEgeszSzamotTartalmazhat", resourceCulture);
            }
        }
        
        internal static string BARHOL_FELVEHETO {
            get {
                return ResourceManager.GetString("BARHOL_FELVEHETO", resourceCulture);
            }
        }
        
        internal static string BEALL_RAKERDEZES {
            get {
                return ResourceManager.GetString("BEALL_RAKERDEZES", resourceCulture);
            }
        }
        
        internal static string BEALL_ROSSZ {
            get {
                return ResourceManager.GetString("BEALL_ROSSZ", resourceCulture);
            }
        }
        
        internal static string BEALLITAS_MENTES_HIBA {
            get {
                return ResourceManager.GetString("BEALLITAS_MENTES_HIBA", resourceCulture);
            }
        }
        
        internal static string BEALLITAS_MENTES_SIKER {
            get {
                return ResourceManager.GetString("BEALLITAS_MENTES_SIKER", resourceCulture);
            }
        }
        
        internal static string BEALLITAS_NEM_ADMIN {
            get {
                return ResourceManager.GetString("BEALLITAS_NEM_ADMIN", resourceCulture);
            }
        }
        
        internal static string BEALLITAS_NEM_HOST {
            get {
                return ResourceManager.GetString("BEALLITAS_NEM_HOST", resourceCulture);
            }
        }
        
        internal static string BEALLITASLETILTASAMASIKFELHASZNALOMIATT {
            get {
                return ResourceManager.GetString("BEALLITASLETILTASAMASIKFELHASZNALOMIATT", resourceCulture);
            }
        }
        
        internal static string BEALLITASOK {
            get {
                return ResourceManager.GetString("BEALLITASOK", resourceCulture);
            }
        }
        
        internal static string BEFEJEZVE {
            get {
                return ResourceManager.GetString("BEFEJEZVE", resourceCulture);
            }
        }
        
        internal static string BEJELENTKEZES {
            get {
                return ResourceManager.GetString("BEJELENTKEZES", resourceCulture);
            }
        }
        
        internal static string BELEPES {
            get {
                return ResourceManager.GetString("BELEPES", resourceCulture);
            }
        }
        
        internal static string BELEPES_SIKERTELEN {
            get {
                return ResourceManager.GetString("BELEPES_SIKERTELEN", resourceCulture);
            }
        }
        
        internal static string BelfoldiIranyitoszamHossza4KaraketerLegyen {
            get {
                return ResourceManager.GetString("BelfoldiIranyitoszamHossza4KaraketerLegyen", resourceCulture);
            }
        }
        
        internal static string BESZALLITASTVEGZOPOSTAHELY {
            get {
                return ResourceManager.GetString("BESZALLITASTVEGZOPOSTAHELY", resourceCulture);
            }
        }
        
        internal static string BETOLTES {
            get {
                return ResourceManager.GetString("BETOLTES", resourceCulture);
            }
        }
        
        internal static string BETOLTES_FAJLBOL {
            get {
                return ResourceManager.GetString("BETOLTES_FAJLBOL", resourceCulture);
            }
        }
        
        internal static string BETOLTES_NINCS_AKTIVACIOS_KOD {
            get {
                return ResourceManager.GetString("BETOLTES_NINCS_AKTIVACIOS_KOD", resourceCulture);
            }
        }
        
        internal static string BETOLTOTT_UGYFELFAJLOK {
            get {
                return ResourceManager.GetString("BETOLTOTT_UGYFELFAJLOK", resourceCulture);
            }
        }
        
        internal static string BIZTONSAGI_MASOLAT_KESZITESE {
            get {
                return ResourceManager.GetString("BIZTONSAGI_MASOLAT_KESZITESE", resourceCulture);
            }
        }
        
        internal static string BIZTONSAGI_MENTES_KESZITESE {
            get {
                return ResourceManager.GetString("BIZTONSAGI_MENTES_KESZITESE", resourceCulture);
            }
        }
        
        internal static string BIZTONSAGI_MENTES_UTVONALA {
            get {
                return ResourceManager.GetString("BIZTONSAGI_MENTES_UTVONALA", resourceCulture);
            }
        }
        
        internal static string BIZTONSAGIMENTESSIKERES {
            get {
                return ResourceManager.GetString("BIZTONSAGIMENTESSIKERES", resourceCulture);
            }
        }
        
        internal static string BIZTONSAGIMENTESSIKERTELEN {
            get {
                return ResourceManager.GetString("BIZTONSAGIMENTESSIKERTELEN", resourceCulture);
            }
        }
        
        internal static string BIZTOS {
            get {
                return ResourceManager.GetString("BIZTOS", resourceCulture);
            }
        }
        
        internal static string BiztosanTorliABeimportalandoCimet {
            get {
                return ResourceManager.GetString("BiztosanTorliABeimportalandoCimet", resourceCulture);
            }
        }
        
        internal static string BiztosanTorliACimet {
            get {
                return ResourceManager.GetString("BiztosanTorliACimet", resourceCulture);
            }
        }
        
        internal static string BiztosHogyTorolniSzeretneAkijeloltElemet {
            get {
                return ResourceManager.GetString("BiztosHogyTorolniSzeretneAkijeloltElemet", resourceCulture);
            }
        }
        
        internal static string BROWSE {
            get {
                return ResourceManager.GetString("BROWSE", resourceCulture);
            }
        }
        
        internal static string CANCEL {
            get {
                return ResourceManager.GetString("CANCEL", resourceCulture);
            }
        }
        
        internal static string CEG {
            get {
                return ResourceManager.GetString("CEG", resourceCulture);
            }
        }
        
        internal static string CegMegnevezese {
            get {
                return ResourceManager.GetString("CegMegnevezese", resourceCulture);
            }
        }
        
        internal static string CEL_MAPPA {
            get {
                return ResourceManager.GetString("CEL_MAPPA", resourceCulture);
            }
        }
        
        internal static string Cim {
            get {
                return ResourceManager.GetString("Cim", resourceCulture);
            }
        }
        
        internal static string CIM_NYOM1 {
            get {
                return ResourceManager.GetString("CIM_NYOM1", resourceCulture);
            }
        }
        
        internal static string CIMADATBAZIS_FRISSITES_DATUM {
            get {
                return ResourceManager.GetString("CIMADATBAZIS_FRISSITES_DATUM", resourceCulture);
            }
        }
        
        internal static string CimadatMegjegyzesCaption {
            get {
                return ResourceManager.GetString("CimadatMegjegyzesCaption", resourceCulture);
            }
        }
        
        internal static string CimadatMegjegyzesMaximum50KarakterLehet {
            get {
                return ResourceManager.GetString("CimadatMegjegyzesMaximum50KarakterLehet", resourceCulture);
            }
        }
        
        internal static string CimadatMegjegyzesWatermarkContent {
            get {
                return ResourceManager.GetString("CimadatMegjegyzesWatermarkContent", resourceCulture);
            }
        }
        
        internal static string CimadatokModosultakMentes {
            get {
                return ResourceManager.GetString("CimadatokModosultakMentes", resourceCulture);
            }
        }
        
        internal static string CimadatokModosultakUjkentVagyModositottkent {
            get {
                return ResourceManager.GetString("CimadatokModosultakUjkentVagyModositottkent", resourceCulture);
            }
        }
        
        internal static string CIMAUTOBONTOTT {
            get {
                return ResourceManager.GetString("CIMAUTOBONTOTT", resourceCulture);
            }
        }
        
        internal static string CimCaption {
            get {
                return ResourceManager.GetString("CimCaption", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_A4 {
            get {
                return ResourceManager.GetString("CIMIRAT_A4", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_ELTOLAS {
            get {
                return ResourceManager.GetString("CIMIRAT_ELTOLAS", resourceCulture);
            }
        }
        
        internal static string CIMIRAT_EMAIL_ELKULDVE {
            get {
                return ResourceManager.GetString("CIMIRAT_EMAIL_ELKULDVE", resourceCulture);
            }
        }
    }
}
