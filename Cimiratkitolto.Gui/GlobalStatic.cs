/*
 * Builds the ordered column lists for the Partner, Kuldemeny and Nemzetkozi tables, and also holds
 * two phone-number patterns, a digit check and two enums. Each Get…Oszlopok method makes a new
 * ObservableCollection of OszlopHelper entries. Each entry pairs a label fetched from
 * Lokalizacio.Instance.GetUIString with a fixed lower-case field key. The …Szerkezet methods pass
 * a third argument holding spreadsheet-style column letters (A…Z, then AA, AB…). Labels are
 * fetched on every call, so a list reflects the localization state at the moment it is built. The
 * methods share no state and can be called in any order.
 */
using System.Collections.ObjectModel;
using System.Linq;

using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Gui
{
    /// <summary>
    /// PhoneRegexp accepts an optional '+', then an optional '06' or '36' prefix, then a .NET
    /// conditional. If the next characters are 20, 30, 70 or 1, that code must be followed by
    /// exactly 7 digits. Otherwise one of the listed two-digit codes (such as 22–29, 32–37 or 52)
    /// must be followed by exactly 6 digits. So '+36201234567' and '0652123456' match, but
    /// '0621234567' fails both branches. PhoneHURegexp accepts either '(1) 234 5678' style text or
    /// 8–9 plain digits not starting with 0, such as '12345678'.
    /// </summary>
    public static class GlobalStatic
    {
        /// <summary>
        /// <para>DHL PHONE: <code>"^\+?((?:[03])6)?(?(?=([237]0|1))([237]0|1)(\d{7})|(2[2-9]|3[2-7]|4[024-9]|5[234679]|6[23689]|7[2-9]|8[02-9]|9[92-69])(\d{6}))$"</code></para>
        /// </summary>
        public const string PhoneRegexp = @"^\+?((?:[03])6)?(?(?=([237]0|1))([237]0|1)(\d{7})|(2[2-9]|3[2-7]|4[024-9]|5[234679]|6[23689]|7[2-9]|8[02-9]|9[92-69])(\d{6}))$";

        /// <summary>
        /// <para>DHL: <code>"^\(\d{1,2}\) \d{3} \d{3,4}$|^[1-9]\d{7,8}$"</code></para>
        /// </summary>
        public const string PhoneHURegexp = @"^\(\d{1,2}\) \d{3} \d{3,4}$|^[1-9]\d{7,8}$";

        #region Methods
        /// <summary>
        /// Returns the partner columns in a fixed order: 16 entries normally, or 15 when export is
        /// true because 'cim' is left out. Without export, the keys and order match
        /// GetPartnerImportOszlopok and the A–P lettered list of GetPartnerOszlopokSzerkezet entry
        /// for entry. In export mode every entry after kezbesitesi_mod moves up one position.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetPartnerOszlopok(bool export)
        {
            // A fresh collection is allocated on every call, so a caller that adds, removes or
            // reorders entries changes only its own copy, never the list another caller received.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>();
            // The first argument is the label text, looked up now by resource key; the second is
            // the field key, a literal that does not change with the language.
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules"));
            // The partner key is 'kezbesitesi_mod', while GetKeresesOszlopok uses 'kezbesito_mod'.
            // These spellings are distinct strings, and each list keeps its own.
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBMOD"), "kezbesitesi_mod"));
            // Only this entry depends on the flag, and it sits between kezbesitesi_mod and irsz.
            // For example, position 5 is 'cim' when export is false, but 'irsz' when export is
            // true.
            if (!export)
                ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cim"));
            // Partner lists spell the postcode key 'irsz', whereas the Kuldemeny lists use
            // 'iranyitoszam' under the same COL_IRSZAM label, so one label can map to different
            // keys depending on the list.
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "irsz"));
            // Here the phone key is 'telefonszam', while the Kuldemeny and Nemzetkozi shipment
            // lists use 'telefon' for the same COL_TELSZAM label.
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefonszam"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email"));
            // Partner lists write the customer-data keys with an underscore ('ugyfeladat_1',
            // 'ugyfeladat_2'); the shipment lists write 'ugyfeladat1' and 'ugyfeladat2' without
            // one.
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat_1"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat_2"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod"));
            // The three kozterulet_* entries (name, jelleg, hsz) appear only in the domestic
            // partner lists; the Nemzetkozi partner lists carry the address in the single 'cim'
            // key instead.
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTNEV"), "kozterulet_nev"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTJELLEG"), "kozterulet_jelleg"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTHSZ"), "kozterulet_hsz"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"), "kezbesito_hely"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMADATMEGJEGYZES"), "megjegyzes"));
            // Returned as built; nothing here caches it, so repeated calls give separate but equal
            // lists.
            return ret;
        }

        /// <summary>
        /// Builds the 14-entry Nemzetkozi partner list. Compared with the partner list it adds
        /// 'szervezetnev', 'orszagkod' and 'fax', and drops kezbesitesi_mod, the three kozterulet
        /// keys and kezbesito_hely. Its keys and order match GetNemzetkoziPartnerImportOszlopok and
        /// the A–N letters of GetNemzetkoziPartnerOszlopokSzerkezet.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetNemzetkoziPartnerOszlopok(bool export)
        {
            // The collection initializer calls Add once per element in the written order, so the
            // order here is the order callers see.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SZERVEZETNEV"), "szervezetnev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ORSZAG"), "orszagkod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cim"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "irsz"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefonszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FAX"), "fax"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat_1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat_2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMADATMEGJEGYZES"), "megjegyzes")
            };
            // 'cim' is always present here, whatever is passed for export.
            return ret;
        }

        /// <summary>
        /// Builds the 29-entry Kuldemeny list. It starts with sorszam and has no 'cim' key, unlike
        /// GetKuldemenyOszlopokSzerkezet and GetKuldemenyImportOszlopok. The recipient address
        /// appears only through the three cimzett_kozterulet_* keys, after the registry key
        /// jegyzeknev.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetKuldemenyOszlopok()
        {
            // The copy-count and inverse labels come from MASOLATOK_SZAMA and INVERZ_MASOLAT,
            // which have no COL_ prefix. The Nemzetkozi lists label the same 'masolatok_szama' key
            // with COL_MASOLATOKSZAMA, so changing that header text means editing two different
            // resource keys.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "iranyitoszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TOMEG"), "tomeg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ALAPDIJ"), "alapdij"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ENY"), "erteknyilvanitas"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UV"), "arufizetes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KSZOLGOK"), "szolgaltatasok"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DIJ"), "dij"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_RAGSZAM"), "ragszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefon"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_JEGYZNEV"), "jegyzeknev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTNEV"), "cimzett_kozterulet_nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTJELLEG"), "cimzett_kozterulet_jelleg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTHSZ"), "cimzett_kozterulet_hsz"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MEGJ"), "megjegyzes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"), "kezbesito_hely"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETX"), "meretX"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETY"), "meretY"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETZ"), "meretZ"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("MASOLATOK_SZAMA"), "masolatok_szama"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("INVERZ_MASOLAT"), "inverz_masolat"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FIXNAP"), "fix_kezbesitesi_nap"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_HULLADEK"), "hulladek")
            };
            // The three meret keys are written with capital letters ('meretX', 'meretY',
            // 'meretZ'), unlike every other key in these lists, so a case-sensitive comparison
            // must match that casing.
            return ret;
        }

        /// <summary>
        /// Builds the 49-entry WCIK import list for Nemzetkozi shipments. The address is split into
        /// kozterulet, kozterulet_jelleg and hazszam, and there is no partnerkod. Item data is
        /// repeated in three numbered groups of seven fields, and the list ends with two document
        /// keys. Its keys and order match GetNemzetkoziKuldemenyOszlopokSzerkezet_WCIK, which
        /// assigns letters A–AW in the same sequence.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetNemzetkoziKuldemenyImportOszlopok_WCIK()
        {
            // The three item groups reuse the same seven VAMADATOK_ARU_* labels, so their headers
            // read the same. Only the key suffix 1, 2 or 3 tells them apart, as in aru_nev1,
            // aru_nev2 and aru_nev3. Adding or removing a group here without doing the same in the
            // WCIK Szerkezet list breaks the one-to-one order between the two.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SZERVEZET"), "szervezet"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ORSZAG"), "orszag"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "iranyitoszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTERULET"), "kozterulet"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTERULET_JELLEG"), "kozterulet_jelleg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_HAZSZAM"), "hazszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefon"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FAX"), "fax"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KULDEMENYTIPUS"), "kuldtip"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TOMEG"), "tomeg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ENY"), "erteknyilvanitas"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UV"), "arufizetes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KSZOLGOK"), "kulonszolgaltatasok"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KULDEMENY_MEGJEGYZES"), "megjegyzes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MASOLATOKSZAMA"), "masolatok_szama"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_VALUTA_ERTEK"), "vam_ertek"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_VALUTANEM"), "valutanem"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EXPORT_ENGEDELYSZAM"), "expengedelyszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ARU_TARTALOM"), "aru_tartalom"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMS_PICK_PACK"), "print_pack"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MEGNEVEZES"), "aru_nev1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG"), "aru_db1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_ERTEK"), "aru_ertek1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_VAMTARIFAKOD"), "vam_tarifakod1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SZARMAZASI_ORSZAG"), "aru_orszag1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG_EGYSEG"), "aru_mennyisegi_egyseg1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SULY"), "aru_suly1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MEGNEVEZES"), "aru_nev2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG"), "aru_db2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_ERTEK"), "aru_ertek2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_VAMTARIFAKOD"), "vam_tarifakod2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SZARMAZASI_ORSZAG"), "aru_orszag2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG_EGYSEG"), "aru_mennyisegi_egyseg2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SULY"), "aru_suly2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MEGNEVEZES"), "aru_nev3"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG"), "aru_db3"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_ERTEK"), "aru_ertek3"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_VAMTARIFAKOD"), "vam_tarifakod3"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SZARMAZASI_ORSZAG"), "aru_orszag3"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG_EGYSEG"), "aru_mennyisegi_egyseg3"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SULY"), "aru_suly3"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_ENGEDELYSZAM"), "engedelyszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_NEV"), "dokumentum_nev")
            };
            // The two document keys here are 'engedelyszam' and 'dokumentum_nev'. The non-WCIK
            // lists map the same two labels to 'dokumentum_azonositoszam' and 'nyomtatvany_szam'.
            return ret;
        }

        /// <summary>
        /// Builds the 38-entry Nemzetkozi shipment import list. It puts partnerkod second and holds
        /// the address in one 'cimzett_cim' key. It adds three kezbesithetetlenseg_* fields, has a
        /// single unnumbered item group (aru_nev, aru_db…), and ends with three document keys
        /// including dokumentum_tipus. It lacks the four priced/result keys that
        /// GetNemzetkoziKuldemenyOszlopok adds.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetNemzetkoziKuldemenyImportOszlopok()
        {
            // The first fifteen keys, sorszam to tomeg, are in the same order as in
            // GetNemzetkoziKuldemenyOszlopok. After that, that list inserts alapdij,
            // szolgaltatasok_dij, ragszam and jegyzeknev, so positions stop lining up from the
            // undeliverability fields onward.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SZERVEZET"), "szervezet"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ORSZAG"), "orszag"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cimzett_cim"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "iranyitoszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefon"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FAX"), "fax"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KULDEMENYTIPUS"), "kuldtip"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TOMEG"), "tomeg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITHETETLENSEG_RENDELKEZES"), "kezbesithetetlenseg_rendelkezes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER"), "kezbesithetetlenseg_rendelkezes_parameter"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD"), "kezbesithetetlenseg_rendelkezes_szallmod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ENY"), "erteknyilvanitas"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UV"), "arufizetes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KSZOLGOK"), "kulonszolgaltatasok"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KULDEMENY_MEGJEGYZES"), "megjegyzes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MASOLATOKSZAMA"), "masolatok_szama"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_VALUTA_ERTEK"), "vam_ertek"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_VALUTANEM"), "valutanem"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EXPORT_ENGEDELYSZAM"), "expengedelyszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ARU_TARTALOM"), "aru_tartalom"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMS_PICK_PACK"), "print_pack"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MEGNEVEZES"), "aru_nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG"), "aru_db"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_ERTEK"), "aru_ertek"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_VAMTARIFAKOD"), "vam_tarifakod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SZARMAZASI_ORSZAG"), "aru_orszag"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG_EGYSEG"), "aru_mennyisegi_egyseg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SULY"), "aru_suly"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_ENGEDELYSZAM"), "dokumentum_azonositoszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_NEV"), "nyomtatvany_szam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_DOKUMENTUM_TIPUS"), "dokumentum_tipus")
            };
            // COL_DOKUMENTUM_NEV labels the key 'nyomtatvany_szam' here. So the header text and
            // the key name do not share a stem, and a search by key name will not find the label.
            return ret;
        }

        /// <summary>
        /// Builds the 42-entry Nemzetkozi shipment list: the 38 import keys plus alapdij,
        /// szolgaltatasok_dij, ragszam and jegyzeknev. The keys match
        /// GetNemzetkoziKuldemenyOszlopokSzerkezet, but the order does not. Here the three
        /// kezbesithetetlenseg_* keys follow tomeg directly, while the Szerkezet list places them
        /// at AD–AF after print_pack.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetNemzetkoziKuldemenyOszlopok()
        {
            // A position in this list is not the column letter in the Szerkezet list. For example,
            // alapdij is entry 19 here (sorszam=1 … tomeg=15, the three undeliverability keys
            // 16–18) but has letter P, column 16, there. Match entries by key, not by index.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SZERVEZET"), "szervezet"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ORSZAG"), "orszag"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cimzett_cim"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "iranyitoszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefon"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FAX"), "fax"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KULDEMENYTIPUS"), "kuldtip"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TOMEG"), "tomeg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITHETETLENSEG_RENDELKEZES"), "kezbesithetetlenseg_rendelkezes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER"), "kezbesithetetlenseg_rendelkezes_parameter"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD"), "kezbesithetetlenseg_rendelkezes_szallmod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ALAPDIJ"), "alapdij"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ENY"), "erteknyilvanitas"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UV"), "arufizetes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KSZOLGOK"), "kulonszolgaltatasok"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KSZOLGOK_DIJA"), "szolgaltatasok_dij"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_RAGSZAM"), "ragszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_JEGYZEKNEV"), "jegyzeknev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KULDEMENY_MEGJEGYZES"), "megjegyzes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MASOLATOKSZAMA"), "masolatok_szama"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_VALUTA_ERTEK"), "vam_ertek"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_VALUTANEM"), "valutanem"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EXPORT_ENGEDELYSZAM"), "expengedelyszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ARU_TARTALOM"), "aru_tartalom"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMS_PICK_PACK"), "print_pack"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MEGNEVEZES"), "aru_nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG"), "aru_db"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_ERTEK"), "aru_ertek"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_VAMTARIFAKOD"), "vam_tarifakod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SZARMAZASI_ORSZAG"), "aru_orszag"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG_EGYSEG"), "aru_mennyisegi_egyseg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SULY"), "aru_suly"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_ENGEDELYSZAM"), "dokumentum_azonositoszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_NEV"), "nyomtatvany_szam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_DOKUMENTUM_TIPUS"), "dokumentum_tipus")
            };
            // The registry label here is COL_JEGYZEKNEV, while the domestic lists label the same
            // 'jegyzeknev' key with COL_JEGYZNEV.
            return ret;
        }

        public static ObservableCollection<OszlopHelper> GetKuldemenyOszlopokSzerkezet()
        {
            // Worked letters: nev B, iranyitoszam C … arufizetes I, then szolgaltatasok jumps to K
            // and dij is L. Next, ragszam goes through the two-argument constructor and gets no
            // letter, ugyfeladat1/2 are N/O, email/telefon are Q/R, and partnerkod through
            // cimzett_kozterulet_hsz run S–W.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev", "B"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "iranyitoszam", "C"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules", "D"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cim", "E"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TOMEG"), "tomeg", "F"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ALAPDIJ"), "alapdij", "G"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ENY"), "erteknyilvanitas", "H"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UV"), "arufizetes", "I"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KSZOLGOK"), "szolgaltatasok", "K"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DIJ"), "dij", "L"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_RAGSZAM"), "ragszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat1", "N"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat2", "O"),

                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email", "Q"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefon", "R"),

                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod", "S"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_JEGYZNEV"), "jegyzeknev", "T"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTNEV"), "cimzett_kozterulet_nev", "U"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTJELLEG"), "cimzett_kozterulet_jelleg", "V"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTHSZ"), "cimzett_kozterulet_hsz", "W"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MEGJ"), "megjegyzes", ""),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"), "kezbesito_hely", ""),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETX"), "meretX", ""),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETY"), "meretY", ""),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETZ"), "meretZ", ""),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("MASOLATOK_SZAMA"), "masolatok_szama", ""),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("INVERZ_MASOLAT"), "inverz_masolat", ""),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FIXNAP"), "fix_kezbesitesi_nap", ""),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_HULLADEK"), "hulladek", "")
            };
            // The last nine entries, megjegyzes to hulladek, pass "" as the third argument instead
            // of a letter.
            return ret;
        }

        /// <summary>
        /// Builds the 49-entry WCIK layout, where entry n carries the nth spreadsheet-style letter.
        /// The 26 single letters end at print_pack (Z), then two-letter codes start at AA. Item
        /// group k begins at column 27 + 7(k−1): aru_nev1 is AA (27), aru_nev2 is AH (34), and
        /// aru_nev3 is AO (41). engedelyszam (48) and dokumentum_nev (49) close the list as AV and
        /// AW.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetNemzetkoziKuldemenyOszlopokSzerkezet_WCIK()
        {
            // The keys and order are identical to GetNemzetkoziKuldemenyImportOszlopok_WCIK, so
            // the two lists align entry for entry. Inserting a key in one without the other, or
            // without re-lettering every following entry, shifts every later column.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam","A"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev", "B"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SZERVEZET"), "szervezet", "C"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ORSZAG"), "orszag", "D"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "iranyitoszam", "E"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules", "F"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTERULET"), "kozterulet", "G"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTERULET_JELLEG"), "kozterulet_jelleg", "H"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_HAZSZAM"), "hazszam", "I"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email", "J"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefon", "K"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FAX"), "fax", "L"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat1", "M"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat2", "N"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KULDEMENYTIPUS"), "kuldtip", "O"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TOMEG"), "tomeg", "P"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ENY"), "erteknyilvanitas", "Q"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UV"), "arufizetes", "R"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KSZOLGOK"), "kulonszolgaltatasok", "S"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KULDEMENY_MEGJEGYZES"), "megjegyzes", "T"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MASOLATOKSZAMA"), "masolatok_szama", "U"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_VALUTA_ERTEK"), "vam_ertek", "V"), 
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_VALUTANEM"), "valutanem", "W"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EXPORT_ENGEDELYSZAM"), "expengedelyszam", "X"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ARU_TARTALOM"), "aru_tartalom", "Y"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMS_PICK_PACK"), "print_pack", "Z"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MEGNEVEZES"), "aru_nev1", "AA"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG"), "aru_db1", "AB"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_ERTEK"), "aru_ertek1", "AC"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_VAMTARIFAKOD"), "vam_tarifakod1", "AD"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SZARMAZASI_ORSZAG"), "aru_orszag1", "AE"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG_EGYSEG"), "aru_mennyisegi_egyseg1", "AF"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SULY"), "aru_suly1", "AG"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MEGNEVEZES"), "aru_nev2", "AH"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG"), "aru_db2", "AI"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_ERTEK"), "aru_ertek2", "AJ"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_VAMTARIFAKOD"), "vam_tarifakod2", "AK"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SZARMAZASI_ORSZAG"), "aru_orszag2", "AL"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG_EGYSEG"), "aru_mennyisegi_egyseg2", "AM"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SULY"), "aru_suly2", "AN"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MEGNEVEZES"), "aru_nev3", "AO"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG"), "aru_db3", "AP"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_ERTEK"), "aru_ertek3", "AQ"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_VAMTARIFAKOD"), "vam_tarifakod3", "AR"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SZARMAZASI_ORSZAG"), "aru_orszag3", "AS"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG_EGYSEG"), "aru_mennyisegi_egyseg3", "AT"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SULY"), "aru_suly3", "AU"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_ENGEDELYSZAM"), "engedelyszam", "AV"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_NEV"), "dokumentum_nev", "AW")
            };
            // AW is the 49th letter code: 26 for A–Z plus 23 for AA–AW.
            return ret;
        }

        /// <summary>
        /// Builds the 42-entry Nemzetkozi layout with letters A–AP: 26 single letters, then AA–AP
        /// for the last 16. It holds the same keys as GetNemzetkoziKuldemenyOszlopok, in a
        /// different order. Here alapdij (P), kulonszolgaltatasok (S), szolgaltatasok_dij (T),
        /// ragszam (U) and jegyzeknev (V) come before the copy and customs fields.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetNemzetkoziKuldemenyOszlopokSzerkezet()
        {
            // The three kezbesithetetlenseg_* entries are placed after print_pack as AD, AE and AF
            // (columns 30–32). In the display list they are entries 16–18, so their letters cannot
            // be derived from that list's positions.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam", "A"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod", "B"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev", "C"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SZERVEZET"), "szervezet", "D"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ORSZAG"), "orszag", "E"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cimzett_cim", "F"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "iranyitoszam", "G"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules", "H"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email", "I"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefon", "J"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FAX"), "fax", "K"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat1", "L"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat2", "M"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KULDEMENYTIPUS"), "kuldtip", "N"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TOMEG"), "tomeg", "O"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ALAPDIJ"), "alapdij", "P"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ENY"), "erteknyilvanitas", "Q"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UV"), "arufizetes", "R"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KSZOLGOK"), "kulonszolgaltatasok", "S"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KSZOLGOK_DIJA"), "szolgaltatasok_dij", "T"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_RAGSZAM"), "ragszam", "U"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_JEGYZEKNEV"), "jegyzeknev", "V"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KULDEMENY_MEGJEGYZES"), "megjegyzes", "W"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MASOLATOKSZAMA"), "masolatok_szama", "X"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_VALUTA_ERTEK"), "vam_ertek", "Y"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_VALUTANEM"), "valutanem", "Z"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EXPORT_ENGEDELYSZAM"), "expengedelyszam", "AA"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ARU_TARTALOM"), "aru_tartalom", "AB"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMS_PICK_PACK"), "print_pack", "AC"),

                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITHETETLENSEG_RENDELKEZES"), "kezbesithetetlenseg_rendelkezes", "AD"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER"), "kezbesithetetlenseg_rendelkezes_parameter", "AE"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD"), "kezbesithetetlenseg_rendelkezes_szallmod", "AF"),

                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MEGNEVEZES"), "aru_nev", "AG"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG"), "aru_db", "AH"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_ERTEK"), "aru_ertek", "AI"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_VAMTARIFAKOD"), "vam_tarifakod", "AJ"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SZARMAZASI_ORSZAG"), "aru_orszag", "AK"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_MENNYISEG_EGYSEG"), "aru_mennyisegi_egyseg", "AL"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("VAMADATOK_ARU_SULY"), "aru_suly", "AM"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_ENGEDELYSZAM"), "dokumentum_azonositoszam", "AN"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_NEV"), "nyomtatvany_szam", "AO"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DOKUMENTUM_DOKUMENTUM_TIPUS"), "dokumentum_tipus", "AP")
            };
            // The last item field, aru_suly, is AM (39), and the three document keys follow as AN,
            // AO and AP (40–42).
            return ret;
        }

        /// <summary>
        /// Builds the 16-entry partner layout lettered A–P in the same key order as
        /// GetPartnerOszlopok(false). Entry n has the nth letter; for example, 'cim' is E (5) and
        /// megjegyzes is P (16). The export variant omits 'cim', so its entries from irsz on no
        /// longer match these letters by position.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetPartnerOszlopokSzerkezet()
        {
            // Letters run without gaps from A to P, unlike the domestic Kuldemeny layout.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam", "A"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev", "B"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules", "C"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBMOD"), "kezbesitesi_mod", "D"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cim", "E"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "irsz", "F"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefonszam", "G"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email", "H"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat_1", "I"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat_2", "J"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod", "K"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTNEV"), "kozterulet_nev", "L"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTJELLEG"), "kozterulet_jelleg", "M"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTHSZ"), "kozterulet_hsz", "N"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"), "kezbesito_hely", "O"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMADATMEGJEGYZES"), "megjegyzes", "P")
            };
            // The last letter, P, is the 16th, matching the entry count of the non-export partner
            // list.
            return ret;
        }

        /// <summary>
        /// Builds the 14-entry Nemzetkozi partner layout, lettered A–N in the same key order as
        /// GetNemzetkoziPartnerOszlopok. For example, orszagkod is D (4), fax is I (9) and
        /// megjegyzes is N (14).
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetNemzetkoziPartnerOszlopokSzerkezet()
        {
            // Here the country key is 'orszagkod', while the Nemzetkozi shipment lists use
            // 'orszag' under the same COL_ORSZAG label.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam", "A"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev", "B"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SZERVEZETNEV"), "szervezetnev", "C"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ORSZAG"), "orszagkod", "D"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules", "E"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cim", "F"),

                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "irsz", "G"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefonszam", "H"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FAX"), "fax", "I"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email", "J"),

                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat_1", "K"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat_2", "L"),

                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod", "M"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMADATMEGJEGYZES"), "megjegyzes", "N")
            };
            // The letters end at N, the 14th, with no gaps.
            return ret;
        }

        /// <summary>
        /// Builds the 26-entry Kuldemeny import list. It matches GetKuldemenyOszlopokSzerkezet key
        /// for key and in order, except that it has no dij, ragszam or jegyzeknev. Like that
        /// layout, it starts with nev rather than sorszam and includes 'cim'.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetKuldemenyImportOszlopok()
        {
            // No column letters are given, so each entry uses the two-argument OszlopHelper
            // constructor. Any column mapping must come from elsewhere, for example by matching
            // keys against GetKuldemenyOszlopokSzerkezet.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "iranyitoszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cim"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TOMEG"), "tomeg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ALAPDIJ"), "alapdij"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ENY"), "erteknyilvanitas"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UV"), "arufizetes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KSZOLGOK"), "szolgaltatasok"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefon"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTNEV"), "cimzett_kozterulet_nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTJELLEG"), "cimzett_kozterulet_jelleg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTHSZ"), "cimzett_kozterulet_hsz"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MEGJ"), "megjegyzes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"), "kezbesito_hely"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETX"), "meretX"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETY"), "meretY"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETZ"), "meretZ"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("MASOLATOK_SZAMA"), "masolatok_szama"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("INVERZ_MASOLAT"), "inverz_masolat"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FIXNAP"), "fix_kezbesitesi_nap"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_HULLADEK"), "hulladek")
            };
            // hulladek is the 26th and last entry, the same final key as in GetKuldemenyOszlopok
            // and GetKeresesOszlopok.
            return ret;
        }

        /// <summary>
        /// Builds the 16-entry partner import list. Its keys and order are identical to
        /// GetPartnerOszlopok with export false and to the A–P layout, so entry n lines up with the
        /// nth letter of GetPartnerOszlopokSzerkezet.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetPartnerImportOszlopok()
        {
            // Filled with separate Add calls rather than an initializer; the result is the same,
            // since entries are appended in call order.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>();
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBMOD"), "kezbesitesi_mod"));
            // 'cim' is always included here, unlike the export form of GetPartnerOszlopok.
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cim"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "irsz"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefonszam"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat_1"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat_2"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTNEV"), "kozterulet_nev"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTJELLEG"), "kozterulet_jelleg"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KOZTHSZ"), "kozterulet_hsz"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"), "kezbesito_hely"));
            ret.Add(new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMADATMEGJEGYZES"), "megjegyzes"));
            // The result is a new list with 16 entries.
            return ret;
        }

        /// <summary>
        /// Builds the 14-entry Nemzetkozi partner import list. Its keys and order are the same as
        /// GetNemzetkoziPartnerOszlopok and the A–N layout of
        /// GetNemzetkoziPartnerOszlopokSzerkezet.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetNemzetkoziPartnerImportOszlopok()
        {
            // The keys include 'szervezetnev', while the Nemzetkozi shipment lists use 'szervezet'
            // under a different label, COL_SZERVEZET.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SZERVEZETNEV"), "szervezetnev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ORSZAG"), "orszagkod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIM"), "cim"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "irsz"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefonszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FAX"), "fax"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat_1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat_2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMADATMEGJEGYZES"), "megjegyzes")
            };
            // The last key is megjegyzes, labelled COL_CIMADATMEGJEGYZES like the partner lists,
            // not COL_MEGJ as in the shipment lists.
            return ret;
        }

        /// <summary>
        /// Builds the 31-entry search list: the 29 keys of GetKuldemenyOszlopok plus kezbesito_mod
        /// and feladas_datuma. Here szolgaltatasok is labelled COL_TOBBLETSZOLG instead of
        /// COL_KSZOLGOK. Also, kezbesito_hely comes before megjegyzes, the reverse of
        /// GetKuldemenyOszlopok, so positions from entry 21 on differ between the two lists.
        /// </summary>
        public static ObservableCollection<OszlopHelper> GetKeresesOszlopok()
        {
            // Worked positions: entries 1–20 (sorszam to cimzett_kozterulet_hsz) match
            // GetKuldemenyOszlopok. Then kezbesito_hely is 21, megjegyzes 22 and kezbesito_mod 23,
            // meretX–Z are 24–26, feladas_datuma is 27, and masolatok_szama to hulladek fill
            // 28–31.
            ObservableCollection<OszlopHelper> ret = new ObservableCollection<OszlopHelper>()
            {
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_SORSZ"), "sorszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_NEV"), "nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_IRSZAM"), "iranyitoszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELEPULES"), "telepules"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TOMEG"), "tomeg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ALAPDIJ"), "alapdij"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_ENY"), "erteknyilvanitas"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UV"), "arufizetes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TOBBLETSZOLG"), "szolgaltatasok"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_DIJ"), "dij"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_RAGSZAM"), "ragszam"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF1"), "ugyfeladat1"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_UGYF2"), "ugyfeladat2"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_EMAIL"), "email"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_TELSZAM"), "telefon"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_PARTNERKOD"), "partnerkod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_JEGYZNEV"), "jegyzeknev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTNEV"), "cimzett_kozterulet_nev"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTJELLEG"), "cimzett_kozterulet_jelleg"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_CIMKOZTHSZ"), "cimzett_kozterulet_hsz"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"), "kezbesito_hely"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MEGJ"), "megjegyzes"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY_KERESES"), "kezbesito_mod"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETX"), "meretX"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETY"), "meretY"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_MERETZ"), "meretZ"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FELADASDATUMA"), "feladas_datuma"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("MASOLATOK_SZAMA"), "masolatok_szama"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("INVERZ_MASOLAT"), "inverz_masolat"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_FIXNAP"), "fix_kezbesitesi_nap"),
                new OszlopHelper(Lokalizacio.Instance.GetUIString("COL_HULLADEK"), "hulladek")
            };
            // The list ends with the same four keys as the other domestic shipment lists, from
            // masolatok_szama to hulladek.
            return ret;
        }

        /// <summary>
        /// Tartalmaz-e legalabb egy number karaktert a string.
        /// </summary>
        public static bool TartalmazSzamot(string szoveg)
        {
            // Null and "" both return false before the loop, so callers need no null check of
            // their own.
            if (string.IsNullOrEmpty(szoveg))
                return false;
            // Each character is tested by parsing its one-character string as an int, which
            // succeeds only for '0'–'9'. The loop returns at the first digit: "Main street 12"
            // stops at '1', while a lone '-', '+' or space fails to parse and is skipped.
            foreach(char c in szoveg.ToList())
                if(int.TryParse(c.ToString(), out _))
                    return true;
            // Reached only when no character parsed as a digit, for example "abc-" or "   ".
            return false;
        }
        #endregion

        #region Enums
        /// <summary>
        /// File-kind choices; the members from CSV to XLSX are numbered explicitly, so their
        /// integer values stay fixed even if members are reordered.
        /// </summary>
        public enum KivalaszthatoTipus
        {
            /// <summary>
            /// Explicit numbers let stored or compared integers map back to the same member: 0 is
            /// CSV, 1 XLS, 2 XML and 3 XLSX.
            /// </summary>
            CSV = 0,
            XLS = 1,
            XML = 2,
            XLSX = 3,
            /// <summary>
            /// Has no explicit value, so it takes one more than the previous member, 4. Casting an
            /// int outside 0–4 to this enum still compiles and gives an unnamed value rather than
            /// this member.
            /// </summary>
            UNKNOW,
        }

        /// <summary>
        /// Szállítási rendelés üzenet művelettípusa.
        /// </summary>
        public enum SzallitasRendelesMuvelet : byte
        {
            /// <summary>
            /// A szállítási rendelés üzenet művelettípusa: Még nem megrendelés, csak szállítás előrejelzés.
            /// </summary>
            EloreJelzes,
            /// <summary>
            /// A szállítási rendelés üzenet művelettípusa: Megrendelés
            /// </summary>
            Megrendeles,
            /// <summary>
            /// A szállítási rendelés üzenet művelettípusa: Különálló megrendelés
            /// </summary>
            KulonalloMegrendeles
        }
        #endregion
    }
}
