namespace Cimiratkitolto.Gui {
    internal partial class Strings {
        
        internal static string LETOLTOTT_VERZIO_NEM_TELEPITHETO_BEJELENTKEZETT_USER {
            get {
                return ResourceManager.GetString("LETOLTOTT_VERZIO_NEM_TELEPITHETO_BEJELENTKEZETT_USER", resourceCulture);
            }
        }
        
        internal static string LETOLTOTT_VERZIO_NEM_TELEPITHETO_NEM_ADMIN {
            get {
                return ResourceManager.GetString("LETOLTOTT_VERZIO_NEM_TELEPITHETO_NEM_ADMIN", resourceCulture);
            }
        }
        
        internal static string LETOLTOTT_VERZIO_NEM_TELEPITHETO_NEM_HOSZT {
            get {
                return ResourceManager.GetString("LETOLTOTT_VERZIO_NEM_TELEPITHETO_NEM_HOSZT", resourceCulture);
            }
        }
        
        internal static string LEZART_FELADATOK {
            get {
                return ResourceManager.GetString("LEZART_FELADATOK", resourceCulture);
            }
        }
        
        internal static string LEZART_JEGYZEK {
            get {
                return ResourceManager.GetString("LEZART_JEGYZEK", resourceCulture);
            }
        }
        
        internal static string LEZART_JEGYZEKEK {
            get {
                return ResourceManager.GetString("LEZART_JEGYZEKEK", resourceCulture);
            }
        }
        
        internal static string LEZFJ_HDR_EFJ_STATUSZ {
            get {
                return ResourceManager.GetString("LEZFJ_HDR_EFJ_STATUSZ", resourceCulture);
            }
        }
        
        internal static string LEZFJ_HDR_FELAD_DATUM {
            get {
                return ResourceManager.GetString("LEZFJ_HDR_FELAD_DATUM", resourceCulture);
            }
        }
        
        internal static string LEZFJ_HDR_FELADO {
            get {
                return ResourceManager.GetString("LEZFJ_HDR_FELADO", resourceCulture);
            }
        }
        
        internal static string LEZFJ_HDR_FELVEVO_HELY {
            get {
                return ResourceManager.GetString("LEZFJ_HDR_FELVEVO_HELY", resourceCulture);
            }
        }
        
        internal static string LEZFJ_HDR_INV_SZAM {
            get {
                return ResourceManager.GetString("LEZFJ_HDR_INV_SZAM", resourceCulture);
            }
        }
        
        internal static string LEZFJ_HDR_KULD_SZAM {
            get {
                return ResourceManager.GetString("LEZFJ_HDR_KULD_SZAM", resourceCulture);
            }
        }
        
        internal static string LEZFJ_HDR_NYITAS_IDOPONT {
            get {
                return ResourceManager.GetString("LEZFJ_HDR_NYITAS_IDOPONT", resourceCulture);
            }
        }
        
        internal static string LEZFJ_HDR_TIPUS {
            get {
                return ResourceManager.GetString("LEZFJ_HDR_TIPUS", resourceCulture);
            }
        }
        
        internal static string LEZFJ_HDR_ZARAS_IDOPONT {
            get {
                return ResourceManager.GetString("LEZFJ_HDR_ZARAS_IDOPONT", resourceCulture);
            }
        }
        
        internal static string MAPPA_LETREHOZASA {
            get {
                return ResourceManager.GetString("MAPPA_LETREHOZASA", resourceCulture);
            }
        }
        
        internal static string MAPPA_VALASZTAS {
            get {
                return ResourceManager.GetString("MAPPA_VALASZTAS", resourceCulture);
            }
        }
        
        internal static string MASOLAS {
            get {
                return ResourceManager.GetString("MASOLAS", resourceCulture);
            }
        }
        
        internal static string MASOLAT {
            get {
                return ResourceManager.GetString("MASOLAT", resourceCulture);
            }
        }
        
        internal static string MASOLATOK_SZAMA {
            get {
                return ResourceManager.GetString("MASOLATOK_SZAMA", resourceCulture);
            }
        }
        
        internal static string MEG_TOBB_SZOLGALTATAS {
            get {
                return ResourceManager.GetString("MEG_TOBB_SZOLGALTATAS", resourceCulture);
            }
        }
        
        internal static string MEGALLAPODAS {
            get {
                return ResourceManager.GetString("MEGALLAPODAS", resourceCulture);
            }
        }
        
        internal static string MEGALLAPODAS_AZONOSITO {
            get {
                return ResourceManager.GetString("MEGALLAPODAS_AZONOSITO", resourceCulture);
            }
        }
        
        internal static string MEGALLAPODAS_STEP_VIEW_UZLETICSG {
            get {
                return ResourceManager.GetString("MEGALLAPODAS_STEP_VIEW_UZLETICSG", resourceCulture);
            }
        }
        
        internal static string MEGEROSITES {
            get {
                return ResourceManager.GetString("MEGEROSITES", resourceCulture);
            }
        }
        
        internal static string MEGJEGYZES {
            get {
                return ResourceManager.GetString("MEGJEGYZES", resourceCulture);
            }
        }
        
        internal static string MEGRENDELES {
            get {
                return ResourceManager.GetString("MEGRENDELES", resourceCulture);
            }
        }
        
        internal static string MEGRENDELES_KERDES {
            get {
                return ResourceManager.GetString("MEGRENDELES_KERDES", resourceCulture);
            }
        }
        
        internal static string MEGSE {
            get {
                return ResourceManager.GetString("MEGSE", resourceCulture);
            }
        }
        
        internal static string MEGSEM {
            get {
                return ResourceManager.GetString("MEGSEM", resourceCulture);
            }
        }
        
        internal static string MEGSZAKIT {
            get {
                return ResourceManager.GetString("MEGSZAKIT", resourceCulture);
            }
        }
        
        internal static string MEGSZAKITVA {
            get {
                return ResourceManager.GetString("MEGSZAKITVA", resourceCulture);
            }
        }
        
        internal static string Mentes {
            get {
                return ResourceManager.GetString("Mentes", resourceCulture);
            }
        }
        
        internal static string MERET {
            get {
                return ResourceManager.GetString("MERET", resourceCulture);
            }
        }
        
        internal static string MERET_MAG {
            get {
                return ResourceManager.GetString("MERET_MAG", resourceCulture);
            }
        }
        
        internal static string MERET_MELY {
            get {
                return ResourceManager.GetString("MERET_MELY", resourceCulture);
            }
        }
        
        internal static string MERET_SZEL {
            get {
                return ResourceManager.GetString("MERET_SZEL", resourceCulture);
            }
        }
        
        internal static string MERETHIBA {
            get {
                return ResourceManager.GetString("MERETHIBA", resourceCulture);
            }
        }
        
        internal static string MIGRACIO_LOKALIS_HIBA {
            get {
                return ResourceManager.GetString("MIGRACIO_LOKALIS_HIBA", resourceCulture);
            }
        }
        
        internal static string MIGRACIO_LOKALIS_HIBA_USER {
            get {
                return ResourceManager.GetString("MIGRACIO_LOKALIS_HIBA_USER", resourceCulture);
            }
        }
        
        internal static string MIGRALAS_UGYFELFAJL_UZENET {
            get {
                return ResourceManager.GetString("MIGRALAS_UGYFELFAJL_UZENET", resourceCulture);
            }
        }
        
        internal static string MIGRALAS_UTAN_ALKALMAZAS_LEALL_UZENET {
            get {
                return ResourceManager.GetString("MIGRALAS_UTAN_ALKALMAZAS_LEALL_UZENET", resourceCulture);
            }
        }
        
        internal static string MINDEN_ADAT_ARCHIVALASA_AMI_TOBB_MINT {
            get {
                return ResourceManager.GetString("MINDEN_ADAT_ARCHIVALASA_AMI_TOBB_MINT", resourceCulture);
            }
        }
        
        internal static string MINDEN_MERET_MEZO_KITOLTESE_KOTELEZO {
            get {
                return ResourceManager.GetString("MINDEN_MERET_MEZO_KITOLTESE_KOTELEZO", resourceCulture);
            }
        }
        
        internal static string MINDENKULONSZOLGAUTOTOROLT {
            get {
                return ResourceManager.GetString("MINDENKULONSZOLGAUTOTOROLT", resourceCulture);
            }
        }
        
        internal static string MinimumEgyVamadatRogziteseKotelezo {
            get {
                return ResourceManager.GetString("MinimumEgyVamadatRogziteseKotelezo", resourceCulture);
            }
        }
        
        internal static string MINTAFAJLOK {
            get {
                return ResourceManager.GetString("MINTAFAJLOK", resourceCulture);
            }
        }
        
        internal static string MINTAFAJLOK_HIBA {
            get {
                return ResourceManager.GetString("MINTAFAJLOK_HIBA", resourceCulture);
            }
        }
        
        internal static string MODOSITAS {
            get {
                return ResourceManager.GetString("MODOSITAS", resourceCulture);
            }
        }
        
        internal static string MODOSITASGOMB {
            get {
                return ResourceManager.GetString("MODOSITASGOMB", resourceCulture);
            }
        }
        
        internal static string Modositaskent {
            get {
                return ResourceManager.GetString("Modositaskent", resourceCulture);
            }
        }
        
        internal static string MORE_INFO_1 {
            get {
                return ResourceManager.GetString("MORE_INFO_1", resourceCulture);
            }
        }
        
        internal static string MORE_INFO_2 {
            get {
                return ResourceManager.GetString("MORE_INFO_2", resourceCulture);
            }
        }
        
        internal static string MUVELET {
            get {
                return ResourceManager.GetString("MUVELET", resourceCulture);
            }
        }
        
        internal static string NAGYOBB_MENNYISEG {
            get {
                return ResourceManager.GetString("NAGYOBB_MENNYISEG", resourceCulture);
            }
        }
        
        internal static string NAGYRAKLAPSZAM {
            get {
                return ResourceManager.GetString("NAGYRAKLAPSZAM", resourceCulture);
            }
        }
        
        internal static string NAPONTA {
            get {
                return ResourceManager.GetString("NAPONTA", resourceCulture);
            }
        }
        
        internal static string NAPOS {
            get {
                return ResourceManager.GetString("NAPOS", resourceCulture);
            }
        }
        
        internal static string NAPSZAM {
            get {
                return ResourceManager.GetString("NAPSZAM", resourceCulture);
            }
        }
        
        internal static string NEM {
            get {
                return ResourceManager.GetString("NEM", resourceCulture);
            }
        }
        
        internal static string NEM_GENERALHATO_DESKTOP_ID {
            get {
                return ResourceManager.GetString("NEM_GENERALHATO_DESKTOP_ID", resourceCulture);
            }
        }
        
        internal static string NEM_LEHET_URES {
            get {
                return ResourceManager.GetString("NEM_LEHET_URES", resourceCulture);
            }
        }
        
        internal static string NEM_TAMOGATOTT_NYOMTATO {
            get {
                return ResourceManager.GetString("NEM_TAMOGATOTT_NYOMTATO", resourceCulture);
            }
        }
        
        internal static string NEMAKTIVEMAIL {
            get {
                return ResourceManager.GetString("NEMAKTIVEMAIL", resourceCulture);
            }
        }
        
        internal static string NemMegfeleloDokumentumTipus {
            get {
                return ResourceManager.GetString("NemMegfeleloDokumentumTipus", resourceCulture);
            }
        }
        
        internal static string NemMegfeleloEmailCim {
            get {
                return ResourceManager.GetString("NemMegfeleloEmailCim", resourceCulture);
            }
        }
        
        internal static string NemMegfeleloTelefonszam {
            get {
                return ResourceManager.GetString("NemMegfeleloTelefonszam", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_CSOMAG {
            get {
                return ResourceManager.GetString("NEMZETKOZI_CSOMAG", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_CSOMAG_ALAPDIJ {
            get {
                return ResourceManager.GetString("NEMZETKOZI_CSOMAG_ALAPDIJ", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_CSOMAG_C1 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_CSOMAG_C1", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_CSOMAG_C2 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_CSOMAG_C2", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_CSOMAG_C3 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_CSOMAG_C3", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_CSOMAG_C4 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_CSOMAG_C4", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_CSOMAG_C5 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_CSOMAG_C5", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_CSOMAG_C6 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_CSOMAG_C6", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_CSOMAG_KULONSZOLGOK {
            get {
                return ResourceManager.GetString("NEMZETKOZI_CSOMAG_KULONSZOLGOK", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ELEKTRONIKUS_FELADOJEGYZEK {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ELEKTRONIKUS_FELADOJEGYZEK", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ELSOBBSEGI_CSOMAG {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ELSOBBSEGI_CSOMAG", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ELSOBBSEGI_CSOMAG_ALAPDIJ {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ELSOBBSEGI_CSOMAG_ALAPDIJ", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ELSOBBSEGI_CSOMAG_C1 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ELSOBBSEGI_CSOMAG_C1", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ELSOBBSEGI_CSOMAG_C2 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ELSOBBSEGI_CSOMAG_C2", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ELSOBBSEGI_CSOMAG_C3 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ELSOBBSEGI_CSOMAG_C3", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ELSOBBSEGI_CSOMAG_C4 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ELSOBBSEGI_CSOMAG_C4", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ELSOBBSEGI_CSOMAG_C5 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ELSOBBSEGI_CSOMAG_C5", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ELSOBBSEGI_CSOMAG_C6 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ELSOBBSEGI_CSOMAG_C6", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ELSOBBSEGI_CSOMAG_KULONSZOLGOK {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ELSOBBSEGI_CSOMAG_KULONSZOLGOK", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_JEGYZEK_NYITASA {
            get {
                return ResourceManager.GetString("NEMZETKOZI_JEGYZEK_NYITASA", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_KERESES {
            get {
                return ResourceManager.GetString("NEMZETKOZI_KERESES", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_KULD_KEZBESITHETETLENSEG_RENDELKEZES {
            get {
                return ResourceManager.GetString("NEMZETKOZI_KULD_KEZBESITHETETLENSEG_RENDELKEZES", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_KULD_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER {
            get {
                return ResourceManager.GetString("NEMZETKOZI_KULD_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_KULD_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD {
            get {
                return ResourceManager.GetString("NEMZETKOZI_KULD_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_LEZART_JEGYZEK {
            get {
                return ResourceManager.GetString("NEMZETKOZI_LEZART_JEGYZEK", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_MPLES_CSOMAG {
            get {
                return ResourceManager.GetString("NEMZETKOZI_MPLES_CSOMAG", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_MPLES_CSOMAG_ALAPDIJ {
            get {
                return ResourceManager.GetString("NEMZETKOZI_MPLES_CSOMAG_ALAPDIJ", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_MPLES_CSOMAG_C1 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_MPLES_CSOMAG_C1", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_MPLES_CSOMAG_C2 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_MPLES_CSOMAG_C2", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_MPLES_CSOMAG_C3 {
            get {
                return ResourceManager.GetString("NEMZETKOZI_MPLES_CSOMAG_C3", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_MPLES_CSOMAG_KULONSZOLGOK {
            get {
                return ResourceManager.GetString("NEMZETKOZI_MPLES_CSOMAG_KULONSZOLGOK", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_PARTNEREK {
            get {
                return ResourceManager.GetString("NEMZETKOZI_PARTNEREK", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZI_ROGZITES {
            get {
                return ResourceManager.GetString("NEMZETKOZI_ROGZITES", resourceCulture);
            }
        }
        
        internal static string NEMZETKOZIDIJTABLAZAT {
            get {
                return ResourceManager.GetString("NEMZETKOZIDIJTABLAZAT", resourceCulture);
            }
        }
        
        internal static string NET_CSOMAG {
            get {
                return ResourceManager.GetString("NET_CSOMAG", resourceCulture);
            }
        }
        
        internal static string NETCSOMAG_DIJAZAS_BEALL {
            get {
                return ResourceManager.GetString("NETCSOMAG_DIJAZAS_BEALL", resourceCulture);
            }
        }
        
        internal static string Nev {
            get {
                return ResourceManager.GetString("Nev", resourceCulture);
            }
        }
        
        internal static string NINCS {
            get {
                return ResourceManager.GetString("NINCS", resourceCulture);
            }
        }
        
        internal static string NINCS_AKTIV_MEGALLAPODAS {
            get {
                return ResourceManager.GetString("NINCS_AKTIV_MEGALLAPODAS", resourceCulture);
            }
        }
        
        internal static string NINCS_BIZTONSAGI_MENTES {
            get {
                return ResourceManager.GetString("NINCS_BIZTONSAGI_MENTES", resourceCulture);
            }
        }
        
        internal static string NINCS_DIJADAT {
            get {
                return ResourceManager.GetString("NINCS_DIJADAT", resourceCulture);
            }
        }
        
        internal static string NINCS_FIXNAP {
            get {
                return ResourceManager.GetString("NINCS_FIXNAP", resourceCulture);
            }
        }
        
        internal static string NINCS_HULLADEK {
            get {
                return ResourceManager.GetString("NINCS_HULLADEK", resourceCulture);
            }
        }
        
        internal static string NINCS_IDOABLAK {
            get {
                return ResourceManager.GetString("NINCS_IDOABLAK", resourceCulture);
            }
        }
        
        internal static string NINCS_KINYOMTATVA_AZ_OSSZES_CIMIRAT {
            get {
                return ResourceManager.GetString("NINCS_KINYOMTATVA_AZ_OSSZES_CIMIRAT", resourceCulture);
            }
        }
        
        internal static string NINCS_KIVALASZTVA_NYOMTATO {
            get {
                return ResourceManager.GetString("NINCS_KIVALASZTVA_NYOMTATO", resourceCulture);
            }
        }
        
        internal static string NINCS_LEHIVAS_DIJ {
            get {
                return ResourceManager.GetString("NINCS_LEHIVAS_DIJ", resourceCulture);
            }
        }
        
        internal static string NINCS_LETOLTES {
            get {
                return ResourceManager.GetString("NINCS_LETOLTES", resourceCulture);
            }
        }
        
        internal static string NINCS_MEGADVA_CIMZETT {
            get {
                return ResourceManager.GetString("NINCS_MEGADVA_CIMZETT", resourceCulture);
            }
        }
        
        internal static string NINCS_MEGADVA_FELADO {
            get {
                return ResourceManager.GetString("NINCS_MEGADVA_FELADO", resourceCulture);
            }
        }
        
        internal static string NINCS_NYITOTT_JEGYZEK {
            get {
                return ResourceManager.GetString("NINCS_NYITOTT_JEGYZEK", resourceCulture);
            }
        }
        
        internal static string NINCS_SZALLITASRENDELES {
            get {
                return ResourceManager.GetString("NINCS_SZALLITASRENDELES", resourceCulture);
            }
        }
        
        internal static string NINCS_SZALLITASRENDELES_POSTAI_MEGALLAPODAS_SZERINT {
            get {
                return ResourceManager.GetString("NINCS_SZALLITASRENDELES_POSTAI_MEGALLAPODAS_SZERINT", resourceCulture);
            }
        }
        
        internal static string NINCS_UGYFEL_TOOLTIP {
            get {
                return ResourceManager.GetString("NINCS_UGYFEL_TOOLTIP", resourceCulture);
            }
        }
        
        internal static string NO {
            get {
                return ResourceManager.GetString("NO", resourceCulture);
            }
        }
        
        internal static string NORMAL {
            get {
                return ResourceManager.GetString("NORMAL", resourceCulture);
            }
        }
        
        internal static string NORMAL_CSOMAG {
            get {
                return ResourceManager.GetString("NORMAL_CSOMAG", resourceCulture);
            }
        }
        
        internal static string NORMAL_PAPIR {
            get {
                return ResourceManager.GetString("NORMAL_PAPIR", resourceCulture);
            }
        }
        
        internal static string NYELV {
            get {
                return ResourceManager.GetString("NYELV", resourceCulture);
            }
        }
        
        internal static string NYITOTT_FELADAS {
            get {
                return ResourceManager.GetString("NYITOTT_FELADAS", resourceCulture);
            }
        }
        
        internal static string NYITOTT_JEGYZEK_HIBA {
            get {
                return ResourceManager.GetString("NYITOTT_JEGYZEK_HIBA", resourceCulture);
            }
        }
        
        internal static string NYOMTATAS {
            get {
                return ResourceManager.GetString("NYOMTATAS", resourceCulture);
            }
        }
        
        internal static string NYOMTATAS_FOLYAMATBAN {
            get {
                return ResourceManager.GetString("NYOMTATAS_FOLYAMATBAN", resourceCulture);
            }
        }
        
        internal static string NYOMTATAS_HIBA {
            get {
                return ResourceManager.GetString("NYOMTATAS_HIBA", resourceCulture);
            }
        }
        
        internal static string NYOMTATO_KIVALASZTAS {
            get {
                return ResourceManager.GetString("NYOMTATO_KIVALASZTAS", resourceCulture);
            }
        }
        
        internal static string NYOMTATVANY_SZAMA {
            get {
                return ResourceManager.GetString("NYOMTATVANY_SZAMA", resourceCulture);
            }
        }
        
        internal static string OK {
            get {
                return ResourceManager.GetString("OK", resourceCulture);
            }
        }
        
        internal static string OKGOMB {
            get {
                return ResourceManager.GetString("OKGOMB", resourceCulture);
            }
        }
        
        internal static string OrszagKod {
            get {
                return ResourceManager.GetString("OrszagKod", resourceCulture);
            }
        }
        
        internal static string OrszagokCaption {
            get {
                return ResourceManager.GetString("OrszagokCaption", resourceCulture);
            }
        }
        
        internal static string ORZ_0NAP {
            get {
                return ResourceManager.GetString("ORZ_0NAP", resourceCulture);
            }
        }
        
        internal static string ORZ_10NAP {
            get {
                return ResourceManager.GetString("ORZ_10NAP", resourceCulture);
            }
        }
        
        internal static string ORZ_5NAP {
            get {
                return ResourceManager.GetString("ORZ_5NAP", resourceCulture);
            }
        }
        
        internal static string ORZESI_IDO {
            get {
                return ResourceManager.GetString("ORZESI_IDO", resourceCulture);
            }
        }
        
        internal static string OSSZEGZES {
            get {
                return ResourceManager.GetString("OSSZEGZES", resourceCulture);
            }
        }
        
        internal static string OSSZES_FELADO_EMAIL_EGYUTTES_MEGADAS {
            get {
                return ResourceManager.GetString("OSSZES_FELADO_EMAIL_EGYUTTES_MEGADAS", resourceCulture);
            }
        }
        
        internal static string OSSZES_NYOMTATO_KIVALASZTASA {
            get {
                return ResourceManager.GetString("OSSZES_NYOMTATO_KIVALASZTASA", resourceCulture);
            }
        }
        
        internal static string OSSZTOMEG {
            get {
                return ResourceManager.GetString("OSSZTOMEG", resourceCulture);
            }
        }
        
        internal static string PAPIRCSERE_DIALOG {
            get {
                return ResourceManager.GetString("PAPIRCSERE_DIALOG", resourceCulture);
            }
        }
        
        internal static string PARTNER_ADAT_MIGRALAS_KERDES {
            get {
                return ResourceManager.GetString("PARTNER_ADAT_MIGRALAS_KERDES", resourceCulture);
            }
        }
        
        internal static string PARTNEREK {
            get {
                return ResourceManager.GetString("PARTNEREK", resourceCulture);
            }
        }
        
        internal static string PartnerEmailCaption {
            get {
                return ResourceManager.GetString("PartnerEmailCaption", resourceCulture);
            }
        }
        
        internal static string PartnerEmailWatermarkContent {
            get {
                return ResourceManager.GetString("PartnerEmailWatermarkContent", resourceCulture);
            }
        }
        
        internal static string PARTNEREXPIMPTITLE {
            get {
                return ResourceManager.GetString("PARTNEREXPIMPTITLE", resourceCulture);
            }
        }
        
        internal static string PARTNEREXPTITLE {
            get {
                return ResourceManager.GetString("PARTNEREXPTITLE", resourceCulture);
            }
        }
        
        internal static string PartnerFaxCaption {
            get {
                return ResourceManager.GetString("PartnerFaxCaption", resourceCulture);
            }
        }
        
        internal static string PARTNERIMPORT_HIBAS_TETELEK {
            get {
                return ResourceManager.GetString("PARTNERIMPORT_HIBAS_TETELEK", resourceCulture);
            }
        }
        
        internal static string PARTNERIMPORTTITLE {
            get {
                return ResourceManager.GetString("PARTNERIMPORTTITLE", resourceCulture);
            }
        }
        
        internal static string PARTNERIMPSZERKTITLE {
            get {
                return ResourceManager.GetString("PARTNERIMPSZERKTITLE", resourceCulture);
            }
        }
        
        internal static string PartnerKeresesCaption {
            get {
                return ResourceManager.GetString("PartnerKeresesCaption", resourceCulture);
            }
        }
        
        internal static string PartnerKeresesWatermarkContent {
            get {
                return ResourceManager.GetString("PartnerKeresesWatermarkContent", resourceCulture);
            }
        }
        
        internal static string Partnerkod {
            get {
                return ResourceManager.GetString("Partnerkod", resourceCulture);
            }
        }
        
        internal static string PartnerKodCaption {
            get {
                return ResourceManager.GetString("PartnerKodCaption", resourceCulture);
            }
        }
        
        internal static string PartnerKodMaximum100KarakterLehet {
            get {
                return ResourceManager.GetString("PartnerKodMaximum100KarakterLehet", resourceCulture);
            }
        }
        
        internal static string PartnerKodNemEgyedi {
            get {
                return ResourceManager.GetString("PartnerKodNemEgyedi", resourceCulture);
            }
        }
        
        internal static string PartnerKodWatermarkContent {
            get {
                return ResourceManager.GetString("PartnerKodWatermarkContent", resourceCulture);
            }
        }
        
        internal static string PartnerNevCaption {
            get {
                return ResourceManager.GetString("PartnerNevCaption", resourceCulture);
            }
        }
        
        internal static string PartnerNevenekMegadasaKotelezo {
            get {
                return ResourceManager.GetString("PartnerNevenekMegadasaKotelezo", resourceCulture);
            }
        }
        
        internal static string PartnerNevMaximum120KarakterLehet {
            get {
                return ResourceManager.GetString("PartnerNevMaximum120KarakterLehet", resourceCulture);
            }
        }
        
        internal static string PartnerNevMaximumXKarakterLehet {
            get {
                return ResourceManager.GetString("PartnerNevMaximumXKarakterLehet", resourceCulture);
            }
        }
        
        internal static string PartnerNevMinimum3KarakterLehet {
            get {
                return ResourceManager.GetString("PartnerNevMinimum3KarakterLehet", resourceCulture);
            }
        }
        
        internal static string PartnerNevWatermarkContent {
            get {
                return ResourceManager.GetString("PartnerNevWatermarkContent", resourceCulture);
            }
        }
        
        internal static string PartnerSzervezetNevCaption {
            get {
                return ResourceManager.GetString("PartnerSzervezetNevCaption", resourceCulture);
            }
        }
        
        internal static string PartnerSzervezetNevMaximum120KarakterLehet {
            get {
                return ResourceManager.GetString("PartnerSzervezetNevMaximum120KarakterLehet", resourceCulture);
            }
        }
        
        internal static string PartnerSzervezetNevWatermarkContent {
            get {
                return ResourceManager.GetString("PartnerSzervezetNevWatermarkContent", resourceCulture);
            }
        }
        
        internal static string PartnerTelefonszamCaption {
            get {
                return ResourceManager.GetString("PartnerTelefonszamCaption", resourceCulture);
            }
        }
        
        internal static string PartnerTelefonszamWatermarkContent {
            get {
                return ResourceManager.GetString("PartnerTelefonszamWatermarkContent", resourceCulture);
            }
        }
        
        internal static string PARTNERTORZS_EPITES {
            get {
                return ResourceManager.GetString("PARTNERTORZS_EPITES", resourceCulture);
            }
        }
        
        internal static string PartnerUgyfeladat1Caption {
            get {
                return ResourceManager.GetString("PartnerUgyfeladat1Caption", resourceCulture);
            }
        }
        
        internal static string PartnerUgyfeladat1WatermarkContent {
            get {
                return ResourceManager.GetString("PartnerUgyfeladat1WatermarkContent", resourceCulture);
            }
        }
        
        internal static string PartnerUgyfeladat2Caption {
            get {
                return ResourceManager.GetString("PartnerUgyfeladat2Caption", resourceCulture);
            }
        }
        
        internal static string PartnerUgyfeladat2WatermarkContent {
            get {
                return ResourceManager.GetString("PartnerUgyfeladat2WatermarkContent", resourceCulture);
            }
        }
        
        internal static string PDF_FOLYAMATBAN {
            get {
                return ResourceManager.GetString("PDF_FOLYAMATBAN", resourceCulture);
            }
        }
        
        internal static string PDF_KESZITESE {
            get {
                return ResourceManager.GetString("PDF_KESZITESE", resourceCulture);
            }
        }
        
        internal static string PDFFAJLKESZITESE {
            get {
                return ResourceManager.GetString("PDFFAJLKESZITESE", resourceCulture);
            }
        }
    }
}
