/*
 * Gathers the fixed texts the model shares: shipment service codes, street-type words, import
 * status values, keys for stored settings and grid layouts, column and field names for partner and
 * shipment import and export (domestic, international, customs lines and documents), package and
 * fee type codes, download type codes, master-data XML file names, two email patterns and a file
 * dialog filter. Every member is a public const string, so the class holds no state, needs no
 * instance and imposes no call order; code reads Constants.Name directly. C# copies const values
 * into each compiled caller, so an edited value reaches another assembly only after that assembly
 * is rebuilt. Several groups reuse identical texts, so a value alone does not show which group it
 * came from.
 */
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// Declared as an ordinary public class, but every field is const and therefore implicitly
    /// static, so members are reached through the type name and an instance would carry nothing.
    /// Because the values are compile-time literals they can appear in switch case labels and
    /// attribute arguments, which static readonly fields could not. Renaming an identifier leaves
    /// its text unchanged; editing a text changes it for every place that uses the constant.
    /// </summary>
    public class Constants
    {
        #region Kuldemeny szolgaltatas kodok

        /// <summary>
        /// Each service code is "K_" followed by three capital letters, and the eleven values are
        /// pairwise distinct, so a code maps back to exactly one constant. The letters do not
        /// always echo the identifier: KSZ_Szombati is "K_MSZ" and KSZ_Egyedi is "K_EKE", so look a
        /// code up by its constant rather than guessing from the name. KSZ_Idoablak ("K_IDA") and
        /// KSZ_IdoGarancia ("K_IDO") differ only in their last letter, so a prefix test on "K_ID"
        /// matches both.
        /// </summary>
        public const string KSZ_Ejszakai = "K_ESZ";
        public const string KSZ_Extra = "K_EXT";
        public const string KSZ_Zsilipes = "K_ZSK";
        public const string KSZ_Szombati = "K_MSZ";
        public const string KSZ_Idoablak = "K_IDA";
        public const string KSZ_IdoGarancia = "K_IDO";
        public const string KSZ_Egyedi = "K_EKE";
        public const string KSZ_Utanvetel = "K_UVT";
        public const string KSZ_Erteknyilvanitas = "K_ENY";
        public const string KSZ_Raklapcsere = "K_RLC";
        public const string KSZ_Hulladek = "K_HUL";

        #endregion Kuldemeny szolgaltatas kodok

        #region Cimek

        /// <summary>
        /// Lowercase words with accented letters ("út" has ú, "tér" has é). Ordinary string
        /// equality in .NET is ordinal and case-sensitive, so "Út", "ut" or "ter" do not equal
        /// these values. Note also that "utca" begins with "ut", so a StartsWith("ut") test matches
        /// both CIM_UTCA and an accent-free form of CIM_UT, while it never matches "út" itself.
        /// </summary>
        public const string CIM_UTCA = "utca";
        public const string CIM_UT = "út";
        public const string CIM_TER = "tér";

        #endregion Cimek

        #region Partner import/export statusok

        /// <summary>
        /// Sikeresen topolt, torzsbe lepo rekord
        /// </summary>
        public const string IMPORTSTATUS_OK = "OK";

        /// <summary>
        /// Topolas kozben hibat eszlelt es nem toplalhato
        /// </summary>
        public const string IMPORTSTATUS_HIBAS = "FALSE";

        /// <summary>
        /// Hibas adat volt, automatikusan javitutt, OK-ra valtoztatodott.
        /// </summary>
        public const string IMPORTSTATUS_AUTOMATIKUSANJAVITOTT = "AUTO";

        #endregion Partner import/export statusok

        #region Fajl import/export

        /// <summary>
        /// Import/Export cimadat fajl(ok) kiterjesztese
        /// </summary>
        public const string IMPORT_FILE_EXTENSION = "IMPORT_FILE_EXTENSION";

        /// <summary>
        /// Export fajl neve, es helye
        /// </summary>
        public const string PARTNER_EXP_FILENEV = "partner_exp_filenev";

        /// <summary>
        /// Import fajl neve, es helye
        /// </summary>
        public const string PARTNER_IMP_FILENEV = "partner_imp_filenev";

        /// <summary>
        /// Nemzetkozi partner Export fajl neve, es helye
        /// </summary>
        public const string NEMZETKOZI_PARTNER_EXP_FILENEV = "nemzetkozi_partner_exp_filenev";

        /// <summary>
        /// Nemzetkozi partner Import fajl neve, es helye
        /// </summary>
        public const string NEMZETKOZI_PARTNER_IMP_FILENEV = "nemzetkozi_partner_imp_filenev";

        /// <summary>
        /// Kuldemeny Export fajl neve, es helye
        /// </summary>
        public const string KULDEMENY_EXP_FILENEV = "kuldemeny_exp_filenev";

        /// <summary>
        /// Import fajl neve, es helye
        /// </summary>
        public const string KULDEMENY_IMP_FILENEV = "kuldemeny_imp_filenev";

        /// <summary>
        /// Kuldemeny CSV export oszlopsorrend
        /// </summary>
        public const string KULDEMENY_EXP_OSZLOPSORREND = "kuldemeny_exp_oszlopsorrend";

        /// <summary>
        /// Kuldemeny Auto CSV export oszlopsorrend
        /// </summary>
        public const string KULDEMENY_AUTOEXP_OSZLOPSORREND = "kuldemeny_autoexp_oszlopsorrend";

        /// <summary>
        /// Partner CSV export oszlopsorrend
        /// </summary>
        public const string PARTNER_EXP_OSZLOPSORREND = "partner_exp_oszlopsorrend";

        /// <summary>
        /// Its value repeats its identifier in capitals, as IMPORT_FILE_EXTENSION does, whereas the
        /// file-name and column-order keys in this region have lowercase values. A case-sensitive
        /// lookup treats "KEZDETI_BEALLITAS" and "kezdeti_beallitas" as two different keys.
        /// </summary>
        public const string KEZDETI_BEALLITAS = "KEZDETI_BEALLITAS";

        /// <summary>
        /// Nemzetkozi kuldemeny Export fajl neve, es helye
        /// </summary>
        public const string NEMZETKOZI_KULDEMENY_EXP_FILENEV = "nemzetkozi_kuldemeny_exp_filenev";

        /// <summary>
        /// Nemzetkozi kuldemeny Import fajl neve, es helye
        /// </summary>
        public const string NEMZETKOZI_KULDEMENY_IMP_FILENEV = "nemzetkozi_kuldemeny_imp_filenev";

        /// <summary>
        /// Nemzetkozi Kuldemeny CSV export oszlopsorrend
        /// </summary>
        public const string NEMZETKOZI_KULDEMENY_EXP_OSZLOPSORREND = "nemzetkozi_kuldemeny_exp_oszlopsorrend";

        /// <summary>
        /// Kuldemeny Auto CSV export oszlopsorrend
        /// </summary>
        public const string NEMZETKOZI_KULDEMENY_AUTOEXP_OSZLOPSORREND = "nemzetkozi_kuldemeny_autoexp_oszlopsorrend";

        /// <summary>
        /// Partner CSV export oszlopsorrend
        /// </summary>
        public const string NEMZETKOZI_PARTNER_EXP_OSZLOPSORREND = "nemzetkozi_partner_exp_oszlopsorrend";
        #endregion Fajl import/export

        #region GridView
        /// <summary>
        /// Kuldemeny grid oszlopainak sorrend es lathatosag
        /// </summary>
        public const string KULDEMENY_GRID_OSSZLOP_SORREND = "KULDEMENY_GRID_OSSZLOP_SORREND";

        /// <summary>
        /// Partner grid oszlopainak sorrend es lathatosag
        /// </summary>
        public const string PARTNER_GRID_OSSZLOP_SORREND = "PARTNER_GRID_OSSZLOP_SORREND";

        /// <summary>
        /// Feladojegyzek grid oszlopainak sorrend es lathatosag
        /// </summary>
        public const string FELADOJEGYZEK_GRID_OSSZLOP_SORREND = "FELADOJEGYZEK_GRID_OSSZLOP_SORREND";

        /// <summary>
        /// Kereses grid oszlopainak sorrend es lathatosag
        /// </summary>
        public const string KERESES_GRID_OSSZLOP_SORREND = "KERESES_GRID_OSSZLOP_SORREND";

        /// <summary>
        /// Nemzetkozi kuldemeny grid oszlopainak sorrend es lathatosag
        /// </summary>
        public const string NEMZETKOZI_KULDEMENY_GRID_OSSZLOP_SORREND = "NEMZETKOZI_KULDEMENY_GRID_OSSZLOP_SORREND";

        /// <summary>
        /// Nemzetkozi Partner grid oszlopainak sorrend es lathatosag
        /// </summary>
        public const string NEMZETKOZI_PARTNER_GRID_OSSZLOP_SORREND = "NEMZETKOZI_PARTNER_GRID_OSSZLOP_SORREND";

        /// <summary>
        /// Nemzetkozi Feladojegyzek grid oszlopainak sorrend es lathatosag
        /// </summary>
        public const string NEMZETKOZI_FELADOJEGYZEK_GRID_OSSZLOP_SORREND = "NEMZETKOZI_FELADOJEGYZEK_GRID_OSSZLOP_SORREND";

        /// <summary>
        /// Nemzetkozi Kereses grid oszlopainak sorrend es lathatosag
        /// </summary>
        public const string NEMZETKOZI_KERESES_GRID_OSSZLOP_SORREND = "NEMZETKOZI_KERESES_GRID_OSSZLOP_SORREND";

        #endregion GridView

        public const string NYELV = "NYELV";

        /// <summary>
        /// The value is "DESKTOPID", without the underscore and without the _KULCS part of the
        /// identifier, so a text search for the identifier's spelling does not find the value.
        /// </summary>
        public const string DESKTOP_ID_KULCS = "DESKTOPID";

        /// <summary>
        /// The value is only the three letters "AKT"; it equals no other value in this class, so it
        /// cannot clash with another key held in the same lookup.
        /// </summary>
        public const string AKTIVACIOS_KOD_KULCS = "AKT";


        /// <summary>
        /// Header texts for the domestic partner import, all lowercase; the record number column is
        /// "sorszam". Eleven of the sixteen texts also appear in the international partner set
        /// below (sorszam, nev, telepules, cim, irsz, telefonszam, email, ugyfeladat_1,
        /// ugyfeladat_2, partnerkod, megjegyzes); only kezbesitesi_mod, kozterulet_nev,
        /// kozterulet_jelleg, kozterulet_hsz and kezbesito_hely are domestic-only. A header row
        /// made only of shared columns therefore fits both layouts.
        /// </summary>
        public const string PARTNER_IMPORT_REKORD_AZON = "sorszam";

        public const string PARTNER_IMPORT_NEV = "nev";

        public const string PARTNER_IMPORT_TELEPULES = "telepules";

        /// <summary>
        /// The text is "kezbesitesi_mod", while the search export column KERESES_EXPORT_KEZBMOD is
        /// "kezbesito_mod"; the two spellings never compare equal.
        /// </summary>
        public const string PARTNER_IMPORT_KEZBESITESI_MOD = "kezbesitesi_mod";

        public const string PARTNER_IMPORT_CIM = "cim";

        /// <summary>
        /// The postal-code header is "irsz" here, while the domestic shipment export and the search
        /// export use "iranyitoszam" (KULD_IRSZAM, KERESES_EXPORT_IRSZ), so the two spellings are
        /// not interchangeable in a header row.
        /// </summary>
        public const string PARTNER_IMPORT_IRANYITOSZAM = "irsz";

        public const string PARTNER_IMPORT_TELEFONSZAM = "telefonszam";

        public const string PARTNER_IMPORT_EMAIL = "email";

        /// <summary>
        /// Written with an underscore, "ugyfeladat_1" and "ugyfeladat_2", whereas the shipment,
        /// international and search export names use "ugyfeladat1" and "ugyfeladat2"; under ordinal
        /// comparison the two forms differ.
        /// </summary>
        public const string PARTNER_IMPORT_UGYFELADAT_1 = "ugyfeladat_1";

        public const string PARTNER_IMPORT_UGYFELADAT_2 = "ugyfeladat_2";

        public const string PARTNER_IMPORT_PARTNERKOD = "partnerkod";

        public const string PARTNER_IMPORT_KOZTERULET_NEV = "kozterulet_nev";

        public const string PARTNER_IMPORT_KOZTERULET_JELLEG = "kozterulet_jelleg";

        public const string PARTNER_IMPORT_KOZTERULET_HSZ = "kozterulet_hsz";

        /// <summary>
        /// Same text, "kezbesito_hely", as KULD_KEZBESITOHELY and KERESES_EXPORT_KEZBHELY, so this
        /// column name is identical between partner import and the shipment and search export
        /// names.
        /// </summary>
        public const string PARTNER_IMPORT_KEZBESITO_HELY = "kezbesito_hely";

        public const string PARTNER_IMPORT_CIMADAT_MEGJEGYZES = "megjegyzes";

        /// <summary>
        /// International partner import headers: fourteen texts, the eleven shared with the
        /// domestic set plus szervezetnev, orszagkod and fax. Because shared texts are identical,
        /// pairs compare equal, e.g. NEMZETKOZI_PARTNER_IMPORT_NEV == PARTNER_IMPORT_NEV is true,
        /// and code cannot tell them apart by value.
        /// </summary>
        public const string NEMZETKOZI_PARTNER_IMPORT_REKORD_AZON = "sorszam";

        public const string NEMZETKOZI_PARTNER_IMPORT_NEV = "nev";

        /// <summary>
        /// The header is "szervezetnev" here but "szervezet" in the international shipment export
        /// and XML names (NEMZETKOZI_KULD_CIMZETT_SZERVEZET,
        /// NEMZETKOZI_KULD_WCIK_CIMZETT_SZERVEZET).
        /// </summary>
        public const string NEMZETKOZI_PARTNER_IMPORT_SZERVEZET = "szervezetnev";

        /// <summary>
        /// Likewise "orszagkod" here versus "orszag" in the international shipment export and XML
        /// names.
        /// </summary>
        public const string NEMZETKOZI_PARTNER_IMPORT_ORSZAGKOD = "orszagkod"; 

        public const string NEMZETKOZI_PARTNER_IMPORT_TELEPULES = "telepules";

        public const string NEMZETKOZI_PARTNER_IMPORT_CIM = "cim";

        public const string NEMZETKOZI_PARTNER_IMPORT_IRANYITOSZAM = "irsz";

        public const string NEMZETKOZI_PARTNER_IMPORT_TELEFONSZAM = "telefonszam";

        public const string NEMZETKOZI_PARTNER_IMPORT_FAX = "fax"; 

        public const string NEMZETKOZI_PARTNER_IMPORT_EMAIL = "email";

        public const string NEMZETKOZI_PARTNER_IMPORT_UGYFELADAT_1 = "ugyfeladat_1";

        public const string NEMZETKOZI_PARTNER_IMPORT_UGYFELADAT_2 = "ugyfeladat_2";

        public const string NEMZETKOZI_PARTNER_IMPORT_PARTNERKOD = "partnerkod";

        public const string NEMZETKOZI_PARTNER_IMPORT_CIMADAT_MEGJEGYZES = "megjegyzes";

        /// <summary>
        /// Shipment import keys in a different style from the partner headers above: each value
        /// repeats its identifier in capitals with the KULDIMP_ prefix, so none collides with a
        /// lowercase header such as "nev", and the values are distinct from one another within the
        /// block.
        /// </summary>
        public const string KULDIMP_NEV = "KULDIMP_NEV";
        public const string KULDIMP_IRSZAM = "KULDIMP_IRSZAM";
        public const string KULDIMP_TELEPULES = "KULDIMP_TELEPULES";
        public const string KULDIMP_CIM = "KULDIMP_CIM";
        public const string KULDIMP_TOMEG = "KULDIMP_TOMEG";
        public const string KULDIMP_ALAPDIJ = "KULDIMP_ALAPDIJ";
        /// <summary>
        /// ENY and UV correspond by identifier to KULD_ENY ("erteknyilvanitas") and KULD_UV
        /// ("arufizetes") in the export block; the export texts spell the words out while these
        /// keep the short forms from the identifiers.
        /// </summary>
        public const string KULDIMP_ENY = "KULDIMP_ENY";
        public const string KULDIMP_UV = "KULDIMP_UV";
        public const string KULDIMP_KULONSZOLG = "KULDIMP_KULONSZOLG";
        public const string KULDIMP_UGYF1 = "KULDIMP_UGYF1";
        public const string KULDIMP_UGYF2 = "KULDIMP_UGYF2";
        public const string KULDIMP_MEGJ = "KULDIMP_MEGJ";
        public const string KULDIMP_EMAIL = "KULDIMP_EMAIL";
        public const string KULDIMP_TELSZAM = "KULDIMP_TELSZAM";
        public const string KULDIMP_PARNERKOD = "KULDIMP_PARNERKOD";
        public const string KULDIMP_CIMKOZTNEV = "KULDIMP_CIMKOZTNEV";
        public const string KULDIMP_CIMKOZTJELLEG = "KULDIMP_CIMKOZTJELLEG";
        public const string KULDIMP_CIMKOZTHSZ = "KULDIMP_CIMKOZTHSZ";
        /// <summary>
        /// The value is "KULDIMP_KEZBHELY", shorter than the identifier; it is the only constant in
        /// this block whose value is not its own identifier, so comparing against the literal
        /// "KULDIMP_KEZBESITOHELY" never matches.
        /// </summary>
        public const string KULDIMP_KEZBESITOHELY = "KULDIMP_KEZBHELY";
        public const string KULDIMP_MERETX = "KULDIMP_MERETX";
        public const string KULDIMP_MERETY = "KULDIMP_MERETY";
        public const string KULDIMP_MERETZ = "KULDIMP_MERETZ";
        /// <summary>
        /// The export counterparts are "masolatok_szama" (KULD_MASOLATOK_SZAMA) and
        /// "inverz_masolat" (KULD_INVERZ_MASOLAT); the second uses another word form than this
        /// key's INVERZEK_SZAMA.
        /// </summary>
        public const string KULDIMP_MASOLATOK_SZAMA = "KULDIMP_MASOLATOK_SZAMA";
        public const string KULDIMP_INVERZEK_SZAMA = "KULDIMP_INVERZEK_SZAMA";
        public const string KULDIMP_FIXNAP = "KULDIMP_FIXNAP";
        public const string KULDIMP_HULLADEK = "KULDIMP_HULLADEK";

        #region Nemzetkozi cimzettek

        /// <summary>
        /// International shipment import keys begin with the sequence number, the partner code and
        /// the recipient fields; as in the domestic KULDIMP_ block, every value here equals its
        /// identifier.
        /// </summary>
        public const string NEMZETKOZI_KULDIMP_SORSZAM = "NEMZETKOZI_KULDIMP_SORSZAM";
        public const string NEMZETKOZI_KULDIMP_PARTNER_KOD = "NEMZETKOZI_KULDIMP_PARTNER_KOD";

        public const string NEMZETKOZI_KULDIMP_CIMZETT_NEV = "NEMZETKOZI_KULDIMP_CIMZETT_NEV";
        public const string NEMZETKOZI_KULDIMP_CIMZETT_SZERVEZET = "NEMZETKOZI_KULDIMP_CIMZETT_SZERVEZET";
        public const string NEMZETKOZI_KULDIMP_CIMZETT_ORSZAG = "NEMZETKOZI_KULDIMP_CIMZETT_ORSZAG";
        /// <summary>
        /// One key covers the whole address, whereas the XML names further down split it into
        /// "kozterulet", "kozterulet_jelleg" and "hazszam", and the international export uses the
        /// single "cimzett_cim".
        /// </summary>
        public const string NEMZETKOZI_KULDIMP_CIMZETT_CIM = "NEMZETKOZI_KULDIMP_CIMZETT_CIM";
        public const string NEMZETKOZI_KULDIMP_CIMZETT_IRANYITOSZAM = "NEMZETKOZI_KULDIMP_CIMZETT_IRANYITOSZAM";
        public const string NEMZETKOZI_KULDIMP_CIMZETT_TELEPULES = "NEMZETKOZI_KULDIMP_CIMZETT_TELEPULES";
        public const string NEMZETKOZI_KULDIMP_CIMZETT_EMAIL = "NEMZETKOZI_KULDIMP_CIMZETT_EMAIL";
        public const string NEMZETKOZI_KULDIMP_CIMZETT_TELEFONSZAM = "NEMZETKOZI_KULDIMP_CIMZETT_TELEFONSZAM";
        public const string NEMZETKOZI_KULDIMP_CIMZETT_FAX = "NEMZETKOZI_KULDIMP_CIMZETT_FAX";
        public const string NEMZETKOZI_KULDIMP_CIMZETT_UGYFELADAT_1 = "NEMZETKOZI_KULDIMP_CIMZETT_UGYFELADAT_1";
        public const string NEMZETKOZI_KULDIMP_CIMZETT_UGYFELADAT_2 = "NEMZETKOZI_KULDIMP_CIMZETT_UGYFELADAT_2";

        #endregion Nemzetkozi cimzettek
        #region Nemzetkozi kuldemeny import oszlopok

        /// <summary>
        /// Shipment-level import keys for international items; each value repeats its identifier
        /// except NEMZETKOZI_KULDIMP_MASOLATOKSZAMA, whose value has an extra underscore.
        /// </summary>
        public const string NEMZETKOZI_KULDIMP_KULDEMENY_TIPUS = "NEMZETKOZI_KULDIMP_KULDEMENY_TIPUS";
        public const string NEMZETKOZI_KULDIMP_SULY = "NEMZETKOZI_KULDIMP_SULY";
        public const string NEMZETKOZI_KULDIMP_KULDEMENYKATEGORIA = "NEMZETKOZI_KULDIMP_KULDEMENYKATEGORIA";
        public const string NEMZETKOZI_KULDIMP_KULDEMENYKATEGORIA_MAGYARAZAT = "NEMZETKOZI_KULDIMP_KULDEMENYKATEGORIA_MAGYARAZAT";
        /// <summary>
        /// Three keys share the KEZBESITHETETLENSEG_RENDELKEZES stem: the base key, a _PARAMETER
        /// key and a _SZALLITASIMOD key. Their export counterparts further down shorten the last
        /// suffix to "szallmod".
        /// </summary>
        public const string NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES = "NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES";
        public const string NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER = "NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER";
        public const string NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD = "NEMZETKOZI_KULDIMP_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD";
        public const string NEMZETKOZI_KULDIMP_ERTEKNYILVANITAS = "NEMZETKOZI_KULDIMP_ERTEKNYILVANITAS";
        public const string NEMZETKOZI_KULDIMP_UV_OSSZEG = "NEMZETKOZI_KULDIMP_UV_OSSZEG";
        public const string NEMZETKOZI_KULDIMP_KULONSZOLGALTATASOK = "NEMZETKOZI_KULDIMP_KULONSZOLGALTATASOK";
        public const string NEMZETKOZI_KULDIMP_MERET_X = "NEMZETKOZI_KULDIMP_MERET_X";
        public const string NEMZETKOZI_KULDIMP_MERET_Y = "NEMZETKOZI_KULDIMP_MERET_Y";
        public const string NEMZETKOZI_KULDIMP_MERET_Z = "NEMZETKOZI_KULDIMP_MERET_Z";
        public const string NEMZETKOZI_KULDIMP_MEGJEGYZES = "NEMZETKOZI_KULDIMP_MEGJEGYZES";
        /// <summary>
        /// The value is "NEMZETKOZI_KULDIMP_MASOLATOK_SZAMA", with an underscore the identifier
        /// lacks, so text built from the identifier's spelling does not equal it.
        /// </summary>
        public const string NEMZETKOZI_KULDIMP_MASOLATOKSZAMA = "NEMZETKOZI_KULDIMP_MASOLATOK_SZAMA";
        public const string NEMZETKOZI_KULDIMP_VALUTA_ERTEK = "NEMZETKOZI_KULDIMP_VALUTA_ERTEK";
        public const string NEMZETKOZI_KULDIMP_VAUTANEM = "NEMZETKOZI_KULDIMP_VAUTANEM";
        public const string NEMZETKOZI_KULDIMP_EXPORT_ENGEDELYSZAM = "NEMZETKOZI_KULDIMP_EXPORT_ENGEDELYSZAM";
        public const string NEMZETKOZI_KULDIMP_KISERO_OKIRAT_AZONOSITO = "NEMZETKOZI_KULDIMP_KISERO_OKIRAT_AZONOSITO";
        public const string NEMZETKOZI_KULDIMP_ARU_TARTALOM = "NEMZETKOZI_KULDIMP_ARU_TARTALOM";
        /// <summary>
        /// Its XML and export counterparts are both "print_pack", without the EMS part of the
        /// identifier.
        /// </summary>
        public const string NEMZETKOZI_KULDIMP_EMS_PRINT_PACK = "NEMZETKOZI_KULDIMP_EMS_PRINT_PACK";

        #endregion Nemzetkozi kuldemeny import oszlopok

        #region Vam telelj sor

        /// <summary>
        /// Customs line import keys: seven fields (ARU_NEV, ARU_DB, ARU_ERTEK, ARU_VAM_TARIFA_KOD,
        /// ARU_ORSZAG, ARU_MENNYISEGI_EGYSEG, ARU_SULY) with no line number. The XML names further
        /// down repeat the same seven fields with suffixes 1, 2 and 3, and the export names repeat
        /// them without a suffix.
        /// </summary>
        public const string NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_NEV = "NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_NEV";
        public const string NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_DB = "NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_DB";
        public const string NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_ERTEK = "NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_ERTEK";
        public const string NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_VAM_TARIFA_KOD = "NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_VAM_TARIFA_KOD";
        public const string NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_ORSZAG = "NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_ORSZAG";
        public const string NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_MENNYISEGI_EGYSEG = "NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_MENNYISEGI_EGYSEG";
        public const string NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_SULY = "NEMZETKOZI_KULDIMP_VAM_TETEL_ARU_SULY";

        #endregion Vam telelj sor

        #region Dokumentumok

        /// <summary>
        /// Three document keys. The export names also have three ("dokumentum_azonositoszam",
        /// "nyomtatvany_szam", "dokumentum_tipus"), but the XML names have only two, "engedelyszam"
        /// and "dokumentum_nev", and neither equals an export text.
        /// </summary>
        public const string NEMZETKOZI_KULDIMP_DOKUMENTUM_DOKUMENTUM_AZONOSITOSZAM = "NEMZETKOZI_KULDIMP_DOKUMENTUM_DOKUMENTUM_AZONOSITOSZAM";
        public const string NEMZETKOZI_KULDIMP_DOKUMENTUM_NYOMTATVANYSZAM = "NEMZETKOZI_KULDIMP_DOKUMENTUM_NYOMTATVANYSZAM";
        public const string NEMZETKOZI_KULDIMP_DOKUMENTUM_DOKUMENTUMTIPUS = "NEMZETKOZI_KULDIMP_DOKUMENTUM_DOKUMENTUMTIPUS";

        #endregion Dokumentumok

        #region Kuldemeny Export Oszlopok

        /*
	        * sorszam
	        * nev
	        * iranyitoszam
	        * telepules
	        * cim
	        * tomeg
	        * alapdij
	        * erteknyilvanitas
	        * arufizetes
	        * szolgaltatasok
	        * ugyfeladat1
	        * ugyfeladat2
	        * megjegyzes 
	        * email
	        * telefon
	        * partnerkod
	        * cimzett_kozterulet_nev
	        * cimzett_kozterulet_jelleg
	        * cimzett_kozterulet_hsz
	        * meretx
	        * merety 
	        * meretz
	        * dij
	        * ragszam
	        * jegyzekneve
	       */

        public const string KULD_SORSZAM = "sorszam";
        /// <summary>
        /// The list above names 25 columns; the constants are the texts in effect and number 30,
        /// adding kezbesito_hely, masolatok_szama, inverz_masolat, fix_kezbesitesi_nap and
        /// hulladek. Some spellings also differ from the list (meretX with a capital, jegyzeknev),
        /// so go by the values, not the list.
        /// </summary>
        public const string KULD_NEV = "nev";
        public const string KULD_IRSZAM = "iranyitoszam";
        public const string KULD_TELEPULES = "telepules";
        /// <summary>
        /// The address column here is "cim"; the search export has no such column and the
        /// international export uses "cimzett_cim" instead.
        /// </summary>
        public const string KULD_CIM = "cim";
        public const string KULD_TOMEG = "tomeg";
        public const string KULD_ALAPDIJ = "alapdij";
        public const string KULD_ENY = "erteknyilvanitas";
        /// <summary>
        /// The column text is "arufizetes", not the UV of the identifier; the same text is used by
        /// NEMZETKOZI_KULD_UV_OSSZEG, NEMZETKOZI_KULD_WCIK_UV_OSSZEG and KERESES_EXPORT_ARUFIZ.
        /// </summary>
        public const string KULD_UV = "arufizetes";
        /// <summary>
        /// "szolgaltatasok" is shared with KERESES_EXPORT_TOBBLETSZOLG, while the international
        /// names use "kulonszolgaltatasok"; the two never compare equal.
        /// </summary>
        public const string KULD_KULONSZOLG = "szolgaltatasok";
        public const string KULD_UGYF1 = "ugyfeladat1";
        public const string KULD_UGYF2 = "ugyfeladat2";
        public const string KULD_MEGJ = "megjegyzes";
        public const string KULD_EMAIL = "email";
        public const string KULD_TELSZAM = "telefon";
        public const string KULD_PARTNERKOD = "partnerkod";
        public const string KULD_CIMKOZTNEV = "cimzett_kozterulet_nev";
        public const string KULD_CIMKOZTJELLEG = "cimzett_kozterulet_jelleg";
        public const string KULD_CIMKOZTHSZ = "cimzett_kozterulet_hsz";
        /// <summary>
        /// Capital X, Y and Z in "meretX", "meretY", "meretZ"; under ordinal comparison "meretx" is
        /// a different column. KERESES_EXPORT_MERETX and its siblings carry the same capitalised
        /// texts.
        /// </summary>
        public const string KULD_MERETX = "meretX";
        public const string KULD_MERETY = "meretY";
        public const string KULD_MERETZ = "meretZ";
        public const string KULD_DIJ = "dij";
        public const string KULD_RAGSZAM = "ragszam";
        /// <summary>
        /// The value is "jegyzeknev", the same text as NEMZETKOZI_KULD_JEGYZEKNEV and
        /// KERESES_EXPORT_JEGYZEKNEV.
        /// </summary>
        public const string KULD_JEGYZEKNEV = "jegyzeknev";
        public const string KULD_KEZBESITOHELY = "kezbesito_hely";
        public const string KULD_MASOLATOK_SZAMA = "masolatok_szama";
        public const string KULD_INVERZ_MASOLAT = "inverz_masolat";
        /// <summary>
        /// Export and search share "fix_kezbesitesi_nap", while the import key for the same
        /// identifier stem, KULDIMP_FIXNAP, keeps the short uppercase form.
        /// </summary>
        public const string KULD_FIXNAP = "fix_kezbesitesi_nap";
        public const string KULD_HULLADEK = "hulladek";

        #endregion Kuldemeny Export Oszlopok

        #region Nemzetkozi kuldemeny wcik xml-ben
        /// <summary>
        /// Field names for international shipments in the wcik XML. Unlike the export names below,
        /// there is no partner code, no category or fee fields, and the address is split into three
        /// parts; the shared names (kuldtip, tomeg, erteknyilvanitas, arufizetes,
        /// kulonszolgaltatasok, megjegyzes, masolatok_szama, vam_ertek, valutanem, expengedelyszam,
        /// aru_tartalom, print_pack) are identical to the export texts.
        /// </summary>
        public const string NEMZETKOZI_KULD_WCIK_SORSZAM = "sorszam";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_NEV = "nev";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_SZERVEZET = "szervezet";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_ORSZAG = "orszag";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_IRANYITOSZAM = "iranyitoszam";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_TELEPULES = "telepules";
        /// <summary>
        /// The address comes as three fields, "kozterulet", "kozterulet_jelleg" and "hazszam"; the
        /// domestic export counterparts carry a "cimzett_" prefix and end in "_hsz" rather than
        /// "hazszam".
        /// </summary>
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_KOZTERULET = "kozterulet";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_KOZTERULET_JELLEG = "kozterulet_jelleg";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_HAZSZAM = "hazszam";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_EMAIL = "email";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_TELEFONSZAM = "telefon";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_FAX = "fax";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_UGYFELADAT1 = "ugyfeladat1";
        public const string NEMZETKOZI_KULD_WCIK_CIMZETT_UGYFELADAT2 = "ugyfeladat2";
        /// <summary>
        /// "kuldtip" is a short form of the identifier's KULDEMENYTIPUS;
        /// NEMZETKOZI_KULD_KULDEMENYTIPUS has the same text.
        /// </summary>
        public const string NEMZETKOZI_KULD_WCIK_KULDEMENYTIPUS = "kuldtip";
        public const string NEMZETKOZI_KULD_WCIK_TOMEG = "tomeg";
        public const string NEMZETKOZI_KULD_WCIK_ERTEKNYILVANITAS = "erteknyilvanitas";
        public const string NEMZETKOZI_KULD_WCIK_UV_OSSZEG = "arufizetes";
        public const string NEMZETKOZI_KULD_WCIK_KULONSZOLGALTATASOK = "kulonszolgaltatasok";
        public const string NEMZETKOZI_KULD_WCIK_MEGJEGYZES = "megjegyzes";
        public const string NEMZETKOZI_KULD_WCIK_MASOLATOK_SZAMA = "masolatok_szama";
        public const string NEMZETKOZI_KULD_WCIK_VAMERTEK = "vam_ertek";
        public const string NEMZETKOZI_KULD_WCIK_VALUTANEM = "valutanem";
        public const string NEMZETKOZI_KULD_WCIK_EXPORT_ENGEDELYSZAM = "expengedelyszam";
        public const string NEMZETKOZI_KULD_WCIK_ARU_TARTALOM = "aru_tartalom";
        public const string NEMZETKOZI_KULD_WCIK_EMS_PRINT_PACK = "print_pack";
        #endregion
        #region Nemzetkozi Vamtetel sorok
        /// <summary>
        /// Numbered customs lines: each name is the unsuffixed export name plus the line digit. For
        /// example "aru_ertek" (NEMZETKOZI_KULD_VAM_TELEL_ARU_ERTEK) with "1" gives "aru_ertek1",
        /// this line's ERTEK1 value; the tariff field follows the same rule from "vam_tarifakod".
        /// </summary>
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_NEV1 = "aru_nev1";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_DB1 = "aru_db1";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_ERTEK1 = "aru_ertek1";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_VAM_TARIFA_KOD1 = "vam_tarifakod1";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_ORSZAG1 = "aru_orszag1";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_MENNYISEGI_EGYSEG1 = "aru_mennyisegi_egyseg1";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_SULY1 = "aru_suly1";

        /// <summary>
        /// Second line: the same seven fields, each name ending in 2.
        /// </summary>
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_NEV2 = "aru_nev2";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_DB2 = "aru_db2";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_ERTEK2 = "aru_ertek2";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_VAM_TARIFA_KOD2 = "vam_tarifakod2";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_ORSZAG2 = "aru_orszag2";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_MENNYISEGI_EGYSEG2 = "aru_mennyisegi_egyseg2";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_SULY2 = "aru_suly2";

        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_NEV3 = "aru_nev3";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_DB3 = "aru_db3";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_ERTEK3 = "aru_ertek3";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_VAM_TARIFA_KOD3 = "vam_tarifakod3";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_ORSZAG3 = "aru_orszag3";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_MENNYISEGI_EGYSEG3 = "aru_mennyisegi_egyseg3";
        public const string NEMZETKOZI_KULD_WCIK_VAM_TELEL_ARU_SULY3 = "aru_suly3";
        #endregion
        #region Dokumentumok
        /// <summary>
        /// Only two document fields exist in the XML names, against three in the import keys and
        /// the export names.
        /// </summary>
        public const string NEMZETKOZI_KULD_WCIK_DOKUMENTUM_DOKUMENTUM_ENGEDELYSZAM = "engedelyszam";
        public const string NEMZETKOZI_KULD_WCIK_DOKUMENTUM_DOKUMENTUM_NEV = "dokumentum_nev";
        #endregion
        
        #region Nemzetkozi kuldemeny Export Oszlopok

        /*
	        sorszam	
	        partnerkod	
	        nev	
	        szervezet	
	        orszag
	        iranyitoszam	
	        telepules	
	        email	
	        telefon	
	        fax	
	        ugyfeladat1	
	        ugyfeladat2	
	        kuldtip	
	        tomeg	
	        kuldemenykategoria	
	        kuldemenykategoria_magyarazat	
	        kezbesithetetlenseg_rendelkezes	
	        kezbesithetetlenseg_rendelkezes_parameter	
	        kezbesithetetlenseg_rendelkezes_szallmod	
	        alapdij	
	        erteknyilvanitas	
	        arufizetes	
	        kulonszolgaltatasok	
	        szolgaltatasok_dij	
	        ragszam	
	        jegyzeknev	
	        megjegyzes	
	        masolatok_szama	
	        vam_ertek	
	        valutanem 	
	        expengedelyszam	
	        aru_tartalom	
	        print_pack 
	       */

        public const string NEMZETKOZI_KULD_SORSZAM = "sorszam";
        /// <summary>
        /// The list above names 33 columns; the constants number 34, adding "cimzett_cim". Texts
        /// shared with the domestic export (sorszam, partnerkod, nev, iranyitoszam, telepules,
        /// email, telefon, ugyfeladat1, ugyfeladat2, tomeg, alapdij, erteknyilvanitas, arufizetes,
        /// ragszam, jegyzeknev, megjegyzes, masolatok_szama) are identical, so a column with one of
        /// these headers does not by itself show which layout it came from.
        /// </summary>
        public const string NEMZETKOZI_KULD_CIMZETT_PARTNER_KOD = "partnerkod";
        public const string NEMZETKOZI_KULD_CIMZETT_NEV = "nev";
        public const string NEMZETKOZI_KULD_CIMZETT_SZERVEZET = "szervezet";
        public const string NEMZETKOZI_KULD_CIMZETT_ORSZAG = "orszag";
        /// <summary>
        /// A single address column, "cimzett_cim", where the XML names use three split fields and
        /// the domestic export uses "cim".
        /// </summary>
        public const string NEMZETKOZI_KULD_CIMZETT_CIM = "cimzett_cim";
        public const string NEMZETKOZI_KULD_CIMZETT_IRANYITOSZAM = "iranyitoszam";
        public const string NEMZETKOZI_KULD_CIMZETT_TELEPULES = "telepules";
        public const string NEMZETKOZI_KULD_CIMZETT_EMAIL = "email";
        public const string NEMZETKOZI_KULD_CIMZETT_TELEFONSZAM = "telefon";
        public const string NEMZETKOZI_KULD_CIMZETT_FAX = "fax";
        public const string NEMZETKOZI_KULD_CIMZETT_UGYFELADAT1 = "ugyfeladat1";
        public const string NEMZETKOZI_KULD_CIMZETT_UGYFELADAT2 = "ugyfeladat2";
        public const string NEMZETKOZI_KULD_KULDEMENYTIPUS = "kuldtip";
        public const string NEMZETKOZI_KULD_TOMEG = "tomeg";
        public const string NEMZETKOZI_KULD_KULDEMENYKATEGORIA = "kuldemenykategoria";
        public const string NEMZETKOZI_KULD_KULDEMENYKATEGORIA_MAGYARAZAT = "kuldemenykategoria_magyarazat";
        public const string NEMZETKOZI_KULD_KEZBESITHETETLENSEG_RENDELKEZES = "kezbesithetetlenseg_rendelkezes";
        public const string NEMZETKOZI_KULD_KEZBESITHETETLENSEG_RENDELKEZES_PARAMETER = "kezbesithetetlenseg_rendelkezes_parameter";
        /// <summary>
        /// The value ends in "szallmod", shorter than the identifier's SZALLITASIMOD; the list
        /// above uses the same short form.
        /// </summary>
        public const string NEMZETKOZI_KULD_KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD = "kezbesithetetlenseg_rendelkezes_szallmod";
        public const string NEMZETKOZI_KULD_ALAPDIJ = "alapdij";
        public const string NEMZETKOZI_KULD_ERTEKNYILVANITAS = "erteknyilvanitas";
        public const string NEMZETKOZI_KULD_UV_OSSZEG = "arufizetes";
        public const string NEMZETKOZI_KULD_KULONSZOLGALTATASOK = "kulonszolgaltatasok";
        /// <summary>
        /// International fees sit under "szolgaltatasok_dij", while the domestic export and search
        /// export use "dij"; the two texts differ, so the columns do not line up by name.
        /// </summary>
        public const string NEMZETKOZI_KULD_SZOLGALTATASOKDIJ = "szolgaltatasok_dij";
        public const string NEMZETKOZI_KULD_RAGSZAM = "ragszam";
        public const string NEMZETKOZI_KULD_JEGYZEKNEV = "jegyzeknev";
        public const string NEMZETKOZI_KULD_MEGJEGYZES = "megjegyzes";
        public const string NEMZETKOZI_KULD_MASOLATOK_SZAMA = "masolatok_szama";
        public const string NEMZETKOZI_KULD_VAMERTEK = "vam_ertek";
        public const string NEMZETKOZI_KULD_VALUTANEM = "valutanem";
        public const string NEMZETKOZI_KULD_EXPORT_ENGEDELYSZAM = "expengedelyszam";
        public const string NEMZETKOZI_KULD_ARU_TARTALOM = "aru_tartalom";
        public const string NEMZETKOZI_KULD_EMS_PRINT_PACK = "print_pack";

        #endregion Nemzetkozi  kuldemeny Export Oszlopok

        #region Nemzetkozi Vamtetel sorok
        /// <summary>
        /// Unsuffixed customs line names for the export; appending 1, 2 or 3 to any of these seven
        /// gives the matching XML name above, e.g. "aru_suly" becomes "aru_suly3".
        /// </summary>
        public const string NEMZETKOZI_KULD_VAM_TELEL_ARU_NEV = "aru_nev";
        public const string NEMZETKOZI_KULD_VAM_TELEL_ARU_ORSZAG = "aru_orszag";
        public const string NEMZETKOZI_KULD_VAM_TELEL_ARU_MENNYISEGI_EGYSEG = "aru_mennyisegi_egyseg";
        public const string NEMZETKOZI_KULD_VAM_TELEL_ARU_SULY = "aru_suly";
        public const string NEMZETKOZI_KULD_VAM_TELEL_ARU_DB = "aru_db";
        public const string NEMZETKOZI_KULD_VAM_TELEL_ARU_VAM_TARIFA_KOD = "vam_tarifakod";
        public const string NEMZETKOZI_KULD_VAM_TELEL_ARU_ERTEK = "aru_ertek";
      
        #endregion
        
        #region Dokumentumok
        /// <summary>
        /// Three document columns; "dokumentum_azonositoszam" and "dokumentum_tipus" share no text
        /// with the two XML document names.
        /// </summary>
        public const string NEMZETKOZI_KULD_DOKUMENTUM_DOKUMENTUM_AZONOSITOSZAM = "dokumentum_azonositoszam";
        public const string NEMZETKOZI_KULD_DOKUMENTUM_DOKUMENTUM_TIPUS = "dokumentum_tipus";
        public const string NEMZETKOZI_KULD_DOKUMENTUM_NYOMTATVANY_SZAM = "nyomtatvany_szam";
        #endregion

        #region Csomag tipusok

        /// <summary>
        /// Three package codes share one shape: "A_", three digits, "_", three capital letters;
        /// MPLES below has none of these parts and equals its identifier.
        /// </summary>
        public const string cUzletiCsomagTipus = "A_175_UZL";

        public const string cNetCsomagTipus = "A_176_NET";

        public const string cTalvotorCsomagTipus = "A_125_HAR";

        public const string MPLES = "MPLES";

        #endregion Csomag tipusok
        
        /// <summary>
        /// Utánvétel fizetési mód bank
        /// </summary>
        public const string cUtanvetelFizModBanki = "UV_AT";

        /// <summary>
        /// Utánvétel fizetési mód készpénz
        /// </summary>
        public const string cUtanvetelFizModKezpenz = "UV_KP";

        /// <summary>
        /// Kuldemeny dij tipus cimrairat kis
        /// </summary>
        public const string cKuldemenyDijTipusCimKis = "CIMKIS";

        /// <summary>
        /// Kuldemeny dij tipus cimrairat vezeto
        /// </summary>
        public const string cKuldemenyDijTipusCimVez = "CIMVEZ";

        /// <summary>
        /// Kuldemeny dij tipus darab
        /// </summary>
        public const string cKuldemenyDijTipusDarab = "DARAB";

        #region Megrendeles urlap
        /// <summary>
        /// Cimkiadas idopontja urlap megrendeles kapcsolattarto neve
        /// </summary>
        public const string MEGRNDELES_KAPCSOLATARTO_NEV = "MEGRNDELES_KAPCSOLATARTO_NEV";

        /// <summary>
        /// Cimkiadas idopontja urlap megrendeles kapcsolattarto telefonszama
        /// </summary>
        public const string MEGRNDELES_KAPCSOLATARTO_TELEFON = "MEGRNDELES_KAPCSOLATARTO_TELEFON";

        /// <summary>
        /// Cimkiadas idopontja urlap megrendeles kapcsolattarto mobillszama
        /// </summary>
        public const string MEGRNDELES_KAPCSOLATARTO_MOBILTELEFON = "MEGRNDELES_KAPCSOLATARTO_MOBILTELEFON";

        /// <summary>
        /// Cimkiadas idopontja urlap megrendeles cimzett email cime
        /// </summary>
        public const string MEGRNDELES_CIMZETT_EMAIL = "MEGRNDELES_CIMZETT_EMAIL";

        /// <summary>
        /// Cimkiadas idopontja urlap megrendeles
        /// </summary>
        public const string MEGRNDELES_MASOLAT_EMAIL = "MEGRNDELES_MASOLAT_EMAIL";

        /// <summary>
        /// Cimkiadas idopontja urlap megrendeles
        /// </summary>
        public const string MEGRNDELES_BESZALLITOPOSTAHELY = "MEGRNDELES_BESZALLITOPOSTAHELY";
        #endregion Megrendeles urlap

        #region Email Beallitasok

        #region SMTP szerver beallitasok

        /// <summary>
        /// SMTP szervernek szüksége van-e hitelesítésre
        /// </summary>
        public const string SMTP_IS_NEED_AUTH = ("SMTP_IS_NEED_AUTH");

        /// <summary>
        /// SMTP jelszó
        /// </summary>
        public const string SMTP_PASSWORD = ("SMTP_PASSWORD");

        /// <summary>
        /// SMTP jelszó import
        /// </summary>
        public const string SMTP_PASSWORD_IMPORT = ("SMTP_PASSWORD_IMPORT");

        /// <summary>
        /// SMTP port
        /// </summary>
        public const string SMTP_PORT = ("SMTP_PORT");

        /// <summary>
        /// SMTP szerver neve
        /// </summary>
        public const string SMTP_SERVER_NAME = ("SMTP_SERVER_NAME");

        /// <summary>
        /// SMTP felhasználónév
        /// </summary>
        public const string SMTP_USER_NAME = ("SMTP_USER_NAME");

        /// <summary>
        /// SSL engedélyezett?
        /// </summary>
        public const string SMTP_IS_SSL_ENABLED = ("SMTP_IS_SSL_ENABLED");

        /// <summary>
        /// CRAMMD5 engedélyezett?
        /// </summary>
        public const string SMTP_IS_CRAMMD5_ENABLED = ("SMTP_IS_CRAMMD5_ENABLED");

        #endregion SMTP szerver beallitasok

        /// <summary>
        /// Küldjön ÖSSZESÍTŐ-t a feladónak
        /// </summary>
        public const string EMAIL_OSSZESFELADO = ("EMAIL_OSSZESFELADO");

        /// <summary>
        /// Összesítőt milyen e-mail címre kell küldeni
        /// </summary>
        public const string EMAIL_OSSZESFELADOEMAIL = ("EMAIL_OSSZESFELADOEMAIL");

        /// <summary>
        /// Az e-mailekhez csatoljunk EFJ-t a feladónak
        /// </summary>
        public const string EMAIL_FELADOEFJ = ("EMAIL_FELADOEFJ");

        /// <summary>
        /// Küldjön SZÁLLÍTÁS-RENDELÉS-t a Feladónak
        /// </summary>
        public const string EMAIL_FELADOSZALLITASRENDELES = ("EMAIL_FELADOSZALLITASRENDELES");

        /// <summary>
        /// Küldjön TÁJÉKOZTATÓ-t a Feladónak
        /// </summary>
        public const string EMAIL_FELADOTAJEKOZTATO = ("EMAIL_FELADOTAJEKOZTATO");

        /// <summary>
        /// Küldjön HIBAJELZÉS-t a Feladónak
        /// </summary>
        public const string EMAIL_FELADOHIBAJELZES = ("EMAIL_FELADOHIBAJELZES");

        /// <summary>
        /// Küldjön UGYFÉLSZOLGÁLAT-ot a Feladónak
        /// </summary>
        public const string EMAIL_FELADOUGYFELSZOLGALAT = ("EMAIL_FELADOUGYFELSZOLGALAT");

        /// <summary>
        /// Az e-mailekhez csatoljunk EFJ-t a címzettnek CC-ben
        /// </summary>
        public const string EMAIL_CIMZETTEFJCC = ("EMAIL_CIMZETTEFJCC");

        /// <summary>
        /// Az e-mailekhez csatoljunk nemzetközi EFJ-t a címzettnek CC-ben
        /// </summary>
        public const string EMAIL_CIMZETTNEMZETKOZIEFJCC = ("EMAIL_CIMZETTNEMZETKOZIEFJCC");
        /// <summary>
        /// Küldjön SZÁLLÍTÁS-RENDELÉS-t a Címzettnek CC-ben
        /// </summary>
        public const string EMAIL_CIMZETTSZALLITASRENDELESCC = ("EMAIL_CIMZETTSZALLITASRENDELESCC");

        /// <summary>
        /// Küldjön TÁJÉKOZTATÓ-MÁSOLAT-t a Feladónak
        /// </summary>
        public const string EMAIL_CIMZETTTAJEKOZTATOMASOLATFELADONAK = ("EMAIL_CIMZETTTAJEKOZTATOMASOLATFELADONAK");

        /// <summary>
        /// Küldjön HIBAJELZÉS-t a Címzettnek
        /// </summary>
        public const string EMAIL_CIMZETTHIBAJELZESCC = ("EMAIL_CIMZETTHIBAJELZESCC");

        /// <summary>
        /// Küldjön UGYFÉLRENDELKEZÉS-t a Címzettnek
        /// </summary>
        public const string EMAIL_CIMZETTUGYFELRENDELKEZESCC = ("EMAIL_CIMZETTUGYFELRENDELKEZESCC");

        /// <summary>
        /// Küldjön UGYFÉLSZOLGÁLAT-t a Címzettnek
        /// </summary>
        public const string EMAIL_CIMZETTUGYFELSZOLGALATCC = ("EMAIL_CIMZETTUGYFELSZOLGALATCC");

        #endregion Email Beallitasok

        #region QRKod

        /// <summary>
        /// QR kod aktív?
        /// </summary>
        public const string QR_KOD_AKTIV = ("QR_KOD_AKTIV");

        /// <summary>
        /// QR kód tartalom
        /// </summary>
        public const string QR_KOD_TARTALOM = ("QR_KOD_TARTALOM");

        /// <summary>
        /// QR kód szabad szöveg értéke
        /// </summary>
        public const string QR_KOD_SZABAD_SZOVEG = ("QR_KOD_SZABAD_SZOVEG");

        #endregion QRKod

        #region Figyelo UZ

        /// <summary>
        /// Várjon megerősítésre uj feladojegyzék nyitásakor-e?
        /// </summary>
        public const string FIGYUZ_UJFJNYIT = ("FIGYUZ_UJFJNYIT");

        /// <summary>
        /// Várjon megerősítésre uj küldemény rögzitésénél-e?
        /// </summary>
        public const string FIGYUZ_UJKROGZ = ("FIGYUZ_UJKROGZ");

        /// <summary>
        /// Adatbazis archiválás időzítettséga
        /// </summary>
        public const string FIGYUZ_DB = ("FIGYUZ_DB");

        /// <summary>
        /// import archiválás időzítettséga
        /// </summary>
        public const string FIGYUZ_NAP = ("FIGYUZ_NAP");

        #endregion Figyelo UZ

        #region EFJ Kuldes Beallitasok

        /// <summary>
        /// EFJ küldés típus
        /// </summary>
        public const string EFJKULD_TIPUS = ("EFJKULD_TIPUS");

        /// <summary>
        /// Célmappa útvonala
        /// </summary>
        public const string EFJKULD_CELMAPPA = ("EFJKULD_CELMAPPA");

        /// <summary>
        /// Bizonylatnyomtatás
        /// </summary>
        public const string EFJKULD_BIZONYLATNYOMTATAS = ("EFJKULD_BIZONYLATNYOMTATAS");

        /// <summary>
        /// EFJAutomatikus küldése
        /// </summary> 
        public const string EFJKULD_EFJAUTOKULDES = ("EFJKULD_EFJAUTOKULDES");

        #endregion EFJ Kuldes Beallitasok

        #region Cimbealli Beallitasok

        /// <summary>
        /// Feladó utáni cimzetti e-mail cím betöltése.
        /// </summary>
        public const string CIBEALL_EMAIL = ("CIBEALL_EMAIL");

        /// <summary>
        /// A feladó utáni cimzetti telefonszam betöltése.
        /// </summary>
        public const string CIBEALL_TELEFON = ("CIBEALL_TELEFON");

        /// <summary>
        /// Cimzetthez kiválasztott e-mail cím betöltése.
        /// </summary>
        public const string CIBEALL_EMAIL_CIMZETT = ("CIBEALL_EMAIL_CIMZETT");

        /// <summary>
        /// Cimzetthez kiválasztott telefonszám betöltése.
        /// </summary>
        public const string CIBEALL_TELEFON_CIMZETT = ("CIBEALL_TELEFON_CIMZETT");

        /// <summary>
        /// Ügyfélutasítás első sorának betöltése.
        /// </summary>
        public const string CIBEALL_UGYFELADAT1 = ("CIBEALL_UGYFELADAT1");

        /// <summary>
        /// Ügyfélutasítás második sorának betöltése.
        /// </summary>
        public const string CIBEALL_UGYFELADAT2 = ("CIBEALL_UGYFELADAT2");

        /// <summary>
        /// A Címirat mentési útvonala
        /// </summary>
        public const string CIBEALL_CIMIRATMENTESIUTVONAL = ("CIBEALL_CIMIRATMENTESIUTVONAL");

        /// <summary>
        /// A Cimbealli PDF-be nyomtat.
        /// </summary>
        public const string CIBEALL_PDF = ("CIBEALL_PDF");

        /// <summary>
        /// Lezáráskor küldje el az ügyfélnek elektronikus formátumban.
        /// </summary>
        public const string CIBEALL_EMAILKULDES = ("CIBEALL_EMAILKULDES");

        /// <summary>
        /// Cimirat bal cimkekeszlet.
        /// </summary>
        public const string CIBEALL_ETIKETTBAL = ("CIBEALL_ETIKETTBAL");

        /// <summary>
        /// Cimirat bal cimke szovege.
        /// </summary>
        public const string CIBEALL_ETIKETT_SZOVEGBAL = ("CIBEALL_ETIKETT_SZOVEGBAL");

        /// <summary>
        /// Cimirat jobb cimkekeszlet.
        /// </summary>
        public const string CIBEALL_ETIKETTJOBB = ("CIBEALL_ETIKETTJOBB");

        /// <summary>
        /// Cimirat jobb cimke szovege.
        /// </summary>
        public const string CIBEALL_ETIKETT_SZOVEGJOBB = ("CIBEALL_ETIKETT_SZOVEGJOBB");

        /// <summary>
        /// Every key in this region carries the CIBEALL_ prefix and has a value equal to its
        /// identifier, so the identifier spelling is also the text in effect.
        /// </summary>
        public const string CIBEALL_ETIKETT_HELYE = ("CIBEALL_ETIKETT_HELYE");

        /// <summary>
        /// Normál üzleti cimke X oldalt eltolása mm-ben írva
        /// </summary>
        public const string CIBEALL_NORMAL_UZLETI_X = ("CIBEALL_NORMAL_UZLETI_X");

        /// <summary>
        /// Normál üzleti cimke Y tetejéről való eltolása mm-ben írva
        /// </summary>
        public const string CIBEALL_NORMAL_UZLETI_Y = ("CIBEALL_NORMAL_UZLETI_Y");

        /// <summary>
        /// Normál üzleti cimke szövegének eltolása.
        /// </summary>
        public const string CIBEALL_NORMAL_UZLETI_ELTOLAS = ("CIBEALL_NORMAL_UZLETI_ELTOLAS");

        /// <summary>
        /// Sikeres mentés után Nyomtassa ki
        /// </summary>
        public const string CIBEALL_AUTOMATIKUS_NYOMTATAS = ("CIBEALL_AUTOMATIKUS_NYOMTATAS");

        /// <summary>
        /// Sikeres mentés után menjen bele
        /// </summary>
        public const string CIBEALL_AUTOMATIKUS_NYOMTATAS_BCR = ("CIBEALL_AUTOMATIKUS_NYOMTATAS_BCR");

        /// <summary>
        /// (EM_engedelyezve_cimirata4)
        /// </summary>
        public const string CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_CIMIRATA4 = ("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_CIMIRATA4");

        /// <summary>
        /// (EM_engedelyezve_cimirata5)
        /// </summary>
        public const string CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_CIMIRATA5 = ("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_CIMIRATA5");

        /// <summary>
        /// (EM_engedelyezve_FELADOJEGYZEK)
        /// </summary>
        public const string CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_FELADOJEGYZEK = ("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_FELADOJEGYZEK");

        /// <summary>
        /// (EM_engedelyezve_TERTIVEVENY)
        /// </summary>
        public const string CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_TERTIVEVENY = ("CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_TERTIVEVENY");

        /// <summary>
        /// (EM_cimirata4)
        /// </summary>
        public const string CIBEALL_ALAPERTELMEZETT_NYOMTATO_CIMIRATA4 = ("CIBEALL_ALAPERTELMEZETT_NYOMTATO_CIMIRATA4");

        /// <summary>
        /// (EM_cimirata5)
        /// </summary>
        public const string CIBEALL_ALAPERTELMEZETT_NYOMTATO_CIMIRATA5 = ("CIBEALL_ALAPERTELMEZETT_NYOMTATO_CIMIRATA5");

        /// <summary>
        /// Together with the four ..._ENGEDELYEZVE_ keys above, each of the four targets CIMIRATA4,
        /// CIMIRATA5, FELADOJEGYZEK and TERTIVEVENY has one enable key and one printer key with the
        /// same suffix.
        /// </summary>
        public const string CIBEALL_ALAPERTELMEZETT_NYOMTATO_FELADOJEGYZEK = ("CIBEALL_ALAPERTELMEZETT_NYOMTATO_FELADOJEGYZEK");

        public const string CIBEALL_ALAPERTELMEZETT_NYOMTATO_TERTIVEVENY = ("CIBEALL_ALAPERTELMEZETT_NYOMTATO_TERTIVEVENY");

        public const string CIBEALL_INVERZ_CIMIRATKEP = ("CIBEALL_INVERZ_CIMIRATKEP");

        /// <summary>
        /// The AUTOMATIKUS_NYOMTATAS family has five keys: the base key and the _BCR, _OSSZESITO,
        /// _FELADOJEGYZEK and _RAKLAPOS variants; the last three also have a matching _PELDANY key
        /// below.
        /// </summary>
        public const string CIBEALL_AUTOMATIKUS_NYOMTATAS_OSSZESITO = ("CIBEALL_AUTOMATIKUS_NYOMTATAS_OSSZESITO");

        public const string CIBEALL_AUTOMATIKUS_NYOMTATAS_FELADOJEGYZEK = ("CIBEALL_AUTOMATIKUS_NYOMTATAS_FELADOJEGYZEK");

        public const string CIBEALL_AUTOMATIKUS_NYOMTATAS_RAKLAPOS = ("CIBEALL_AUTOMATIKUS_NYOMTATAS_RAKLAPOS");

        /// <summary>
        /// Copy keys exist for OSSZESITO, FELADOJEGYZEK and RAKLAPOS only, matching three of the
        /// five automatic print keys.
        /// </summary>
        public const string CIBEALL_OSSZESITO_PELDANY = ("CIBEALL_OSSZESITO_PELDANY");

        public const string CIBEALL_FELADOJEGYZEK_PELDANY = ("CIBEALL_FELADOJEGYZEK_PELDANY");

        /// <summary>
        /// (Cimrairat megy-e rakláposa nyomtatásra?)
        /// </summary>
        public const string CIBEALL_RAKLAPOS_PELDANY = ("CIBEALL_RAKLAPOS_PELDANY");

        #endregion Cimbealli Beallitasok

        #region Tertivevenybealli Beallitasok

        /// <summary>
        /// Tértivevény bálli Aktív
        /// </summary>
        public const string TEBEALL_AKTIV = ("TEBEALL_AKTIV");

        /// <summary>
        /// Tértivevény Bálli Html beállítása.
        /// </summary>
        public const string TEBEALL_HTML = ("TEBEALL_HTML");

        /// <summary>
        /// Tértivevény email mintája
        /// </summary>
        public const string TEBEALLPOSTA_TEMPLATE = ("TEBEALLPOSTA_TEMPLATE");

        /// <summary>
        /// Tértivevény email mintája
        /// </summary>
        public const string TEBEALLPOSTA_KULDTEMPLATE = ("TEBEALLPOSTA_KULDTEMPLATE");

        #endregion Tertivevenybealli Beallitasok

        #region Alapbealli Beállitások

        /// <summary>
        /// Szállítási díj dátum lekérése
        /// </summary>
        public const string ALAPBEALL_SZALLDIJ = ("ALAPBEALL_SZALLDIJ");

        /// <summary>
        /// Szálítási díj UV és Kezp-re bontortt betöltése
        /// </summary>
        public const string ALAPBEALL_UVKEZ = ("ALAPBEALL_UVKEZ");

        /// <summary>
        /// Ha a Kézbesítő helyen van adatbevitel, akkor a Szállítással együtt-et adja hozzá.
        /// </summary>
        public const string ALAPBEALL_SZALLEGYUTT = ("ALAPBEALL_SZALLEGYUTT");

        /// <summary>
        /// Őrzési idő
        /// </summary>
        public const string ALAPBEALL_ORZIDO = ("ALAPBEALL_ORZIDO");

        /// <summary>
        /// Alapértelmezett különszolgáltatások
        /// </summary>
        public const string ALAPBEALL_KULONSZOLGALTATASOK = ("ALAPBEALL_KULONSZOLGALTATASOK");

        /// <summary>
        /// A separate key from CIBEALL_UGYFELADAT1; the prefixes differ, so the two texts never
        /// collide even though the suffixes match.
        /// </summary>
        public const string ALAPBEALL_UGYFELADAT1 = ("ALAPBEALL_UGYFELADAT1");

        /// <summary>
        /// Leadásnál ha nincs mérve
        /// </summary>
        public const string ALAPBEALL_UTOLSOTOMEG = ("ALAPBEALL_UTOLSOTOMEG");

        public const string ALAPBEALL_UGYFELADAT2 = ("ALAPBEALL_UGYFELADAT2");

        /// <summary>
        /// In this region most values repeat their identifier, but not all:
        /// ALAPBEALL_UTOLSOAUTOMATIKUSBIZTONSAGIMENTESIDOPONTJA has the value
        /// "ALAPBEALL_AUTOMATIKUSBIZTONSAGIMENTESUTOLSOIDOPONTJA" with its words in another order,
        /// and ALAPBEALL_TOBB_FELHASZNALO has "IS_MULTI_USER". Search by value when following a
        /// key.
        /// </summary>
        public const string ALAPBEALL_AUTOTOMEG = ("ALAPBEALL_AUTOTOMEG");

        public const string ALAPBEALL_TERTIVEVENY = ("ALAPBEALL_TERTIVEVENY");

        /// <summary>
        /// Ha nincs irányítószám, vagy cim adat akkor nem szrűri ki, de ezt aprógráfokkal kell jelezni.
        /// </summary>
        public const string ALAPBEALL_CSOKKENTETTCIMELLENORZES = ("ALAPBEALL_CSOKKENTETTCIMELLENORZES");

        /// <summary>
        /// Partnertörzs automatikus építése
        /// </summary>
        public const string ALAPBEALL_PARTNERTORZSEPITES = ("ALAPBEALL_PARTNERTORZSEPITES");

        /// <summary>
        /// Archiválás x naponta
        /// </summary>
        public const string ALAPBEALL_ARCHIVALASXNAPONTA = ("ALAPBEALL_ARCHIVALASXNAPONTA");

        /// <summary>
        /// x-napnál régebbiek archiválása
        /// </summary>
        public const string ALAPBEALL_ARCHIVALASXNAPNALREGEBBIEKRE = ("ALAPBEALL_ARCHIVALASXNAPNALREGEBBIEKRE");

        /// <summary>
        /// Az idő formátuni -> 00:00
        /// </summary>
        public const string ALAPBEALL_ARCHIVALASUTOLSOIDOPONTJA = ("ALAPBEALL_ARCHIVALASUTOLSOIDOPONTJA");

        /// <summary>
        /// ha érték 0, akkor nincs beállítva
        /// </summary>
        public const string ALAPBEALL_BIZTONSAGIMENTESXNAPONTA = ("ALAPBEALL_BIZTONSAGIMENTESXNAPONTA");

        /// <summary>
        /// Utolsó automatikus biztonsági mentés időpontja
        /// </summary>
        public const string ALAPBEALL_UTOLSOAUTOMATIKUSBIZTONSAGIMENTESIDOPONTJA = ("ALAPBEALL_AUTOMATIKUSBIZTONSAGIMENTESUTOLSOIDOPONTJA");

        /// <summary>
        /// € ertéke
        /// </summary>
        public const string ALAPBEALL_EUTDIJ = ("ALAPBEALL_EUTDIJ");

        /// <summary>
        /// alapertelmezett kulonszolgaltatasok importhoz
        /// </summary>
        public const string ALAPBEALL_ALAPERTELMEZETTKULONSZOLGALTATASOKIMPORT = ("ALAPBEALL_ALAPERTELMEZETTKULONSZOLGALTATASOKIMPORT");

        /// <summary>
        /// Import fájl berakó mappa
        /// </summary>
        public const string ALAPBEALL_AUTOIMPORTBEMMAPPA = ("ALAPBEALL_AUTOIMPORTBEMMAPPA");

        /// <summary>
        /// Import fájl kivett mappa
        /// </summary>
        public const string ALAPBEALL_AUTOIMPORTKIMMAPPA = ("ALAPBEALL_AUTOIMPORTKIMMAPPA");

        /// <summary>
        /// Import fajl hibas mappa
        /// </summary>
        public const string ALAPBEALL_AUTOIMPORTHIBAMAPPA = ("ALAPBEALL_AUTOIMPORTHIBAMAPPA");

        /// <summary>
        /// Ha több gépről dolgoznak
        /// </summary>
        public const string ALAPBEALL_TOBB_FELHASZNALO = "IS_MULTI_USER";

        /// <summary>
        /// The value equals the identifier. The Feladojegyzek keys after this region do not: their
        /// values start "FELADOJEGYZEK_BELLAITAS_" or "FELADOJEGYZEK_LEH_BELLAITAS_" and MEGALLAZON
        /// becomes "MEGAZON"; the six LEH_ keys mirror the six others one for one.
        /// </summary>
        public const string ALAPBEALL_HOST_MACHINE_NAME = "ALAPBEALL_HOST_MACHINE_NAME";

        /// <summary>
        /// TOBBDARABPERCIMHELY díj
        /// </summary>
        public const string ALAPBEALL_TOBBDARABPERCIMHELY_DIJ_BEALL = "ALAPBEALL_TOBBDARABPERCIMHELY_DIJ_BEALL";

        /// <summary>
        /// A3_176_NET_DIJAZAS
        /// </summary>
        public const string ALAPBEALL_NETCSOMAG_DIJAZAS_BEALL = "ALAPBEALL_NETCSOMAG_DIJAZAS_BEALL";

        /// <summary>
        /// Automatikus új feladójegyzék export funkció elindulhat-e
        /// </summary>
        public const string ALAPBEALL_AUTO_JEGYZEK_EXPORT = "ALAPBEALL_AUTO_JEGYZEK_EXPORT";

        /// <summary>
        /// Automatikus új feladójegyzék export mappa
        /// </summary>
        public const string ALAPBEALL_AUTO_JEGYZEK_EXPORT_MAPPA = "ALAPBEALL_AUTO_JEGYZEK_EXPORT_MAPPA";

        #endregion Alapbealli Beállitások

        #region Feladojegyzek Beallitasok

        /// <summary>
        /// Automatikus név minta
        /// </summary>
        public const string FELADOJEGYZEKBEALL_MEGALLAZON = ("FELADOJEGYZEK_BELLAITAS_MEGAZON");

        /// <summary>
        /// Felvevőhely
        /// </summary>
        public const string FELADOJEGYZEKBEALL_FELVEVOHELY = ("FELADOJEGYZEK_BELLAITAS_FELVEVOHELY");

        /// <summary>
        /// Számlaszám
        /// </summary>
        public const string FELADOJEGYZEKBEALL_SZAMLASZAM = ("FELADOJEGYZEK_BELLAITAS_SZAMLASZAM");

        /// <summary>
        /// Akcio
        /// </summary>
        public const string FELADOJEGYZEKBEALL_AKCIO = ("FELADOJEGYZEK_BELLAITAS_AKCIO");

        /// <summary>
        /// Partnerlistában szereplő cégbírósági szám
        /// </summary>
        public const string FELADOJEGYZEKBEALL_PARTNERID = ("FELADOJEGYZEK_BELLAITAS_PARTNERID");

        /// <summary>
        /// Partnerlistában szereplő telephelyszám
        /// </summary>
        public const string FELADOJEGYZEKBEALL_CIMID = ("FELADOJEGYZEK_BELLAITAS_CIMID");

        /// <summary>
        /// Automatikus név minta lehetősége
        /// </summary>
        public const string FELADOJEGYZEKBEALL_LEH_MEGALLAZON = ("FELADOJEGYZEK_LEH_BELLAITAS_MEGAZON");

        /// <summary>
        /// felvevő hely jelenjen-e meg
        /// </summary>
        public const string FELADOJEGYZEKBEALL_LEH_FELVEVOHELY = ("FELADOJEGYZEK_LEH_BELLAITAS_FELVEVOHELY");

        /// <summary>
        /// Számlaszám
        /// </summary>
        public const string FELADOJEGYZEKBEALL_LEH_SZAMLASZAM = ("FELADOJEGYZEK_LEH_BELLAITAS_SZAMLASZAM");

        /// <summary>
        /// Akció
        /// </summary>
        public const string FELADOJEGYZEKBEALL_LEH_AKCIO = ("FELADOJEGYZEK_LEH_BELLAITAS_AKCIO");

        /// <summary>
        /// Partnerlistában szereplő cégbírósági szám
        /// </summary>
        public const string FELADOJEGYZEKBEALL_LEH_PARTNERID = ("FELADOJEGYZEK_LEH_BELLAITAS_PARTNERID");

        /// <summary>
        /// Partnerlistában szereplő telephelyszám
        /// </summary>
        public const string FELADOJEGYZEKBEALL_LEH_CIMID = ("FELADOJEGYZEK_LEH_BELLAITAS_CIMID");

        #endregion Feladojegyzek Beallitasok

        #region Tertivevenybealli Beallitasok

        /// <summary>
        /// Tértivevény álló elrendezésű-e
        /// </summary>
        public const string TERTIVEVENY_IS_ALLO = ("TERTIVEVENY_IS_ALLO");

        /// <summary>
        /// Eltolása balról
        /// </summary>
        public const string TERTIVEVENY_X_ELTOLAS = ("TERTIVEVENY_X_ELTOLAS");

        /// <summary>
        /// Eltolása lentről
        /// </summary>
        public const string TERTIVEVENY_Y_ELTOLAS = ("TERTIVEVENY_Y_ELTOLAS");

        #endregion Tertivevenybealli Beallitasok

        #region Keresés export

        /// <summary>
        /// Search export columns: the domestic export set without "cim", plus "kezbesito_mod" and
        /// "feladas_datuma", giving 30 − 1 + 2 = 31 texts. All other texts equal their KULD_
        /// counterparts, including "megjegyzes" under the name CIMKOZTMEGJEGYZES.
        /// </summary>
        public const string KERESES_EXPORT_SORSZAM = ("sorszam");
        public const string KERESES_EXPORT_NEV = ("nev");
        public const string KERESES_EXPORT_IRSZ = ("iranyitoszam");
        public const string KERESES_EXPORT_TELEPULES = ("telepules");
        public const string KERESES_EXPORT_TOMEG = ("tomeg");
        public const string KERESES_EXPORT_ALAPDIJ = ("alapdij");
        public const string KERESES_EXPORT_ENY = ("erteknyilvanitas");
        public const string KERESES_EXPORT_ARUFIZ = ("arufizetes");
        public const string KERESES_EXPORT_TOBBLETSZOLG = ("szolgaltatasok");
        public const string KERESES_EXPORT_DIJ = ("dij");
        public const string KERESES_EXPORT_RAGSZAM = ("ragszam");
        public const string KERESES_EXPORT_UGYFELADAT1 = ("ugyfeladat1");
        public const string KERESES_EXPORT_UGYFELADAT2 = ("ugyfeladat2");
        public const string KERESES_EXPORT_EMAIL = ("email");
        public const string KERESES_EXPORT_TELEFON = ("telefon");
        public const string KERESES_EXPORT_PARTNERKOD = ("partnerkod");
        public const string KERESES_EXPORT_JEGYZEKNEV = ("jegyzeknev");
        public const string KERESES_EXPORT_CIMKOZTNEV = ("cimzett_kozterulet_nev");
        public const string KERESES_EXPORT_CIMKOZTJELLEG = ("cimzett_kozterulet_jelleg");
        public const string KERESES_EXPORT_CIMKOZTHAZSZAM = ("cimzett_kozterulet_hsz");
        public const string KERESES_EXPORT_CIMKOZTMEGJEGYZES = ("megjegyzes");
        /// <summary>
        /// "kezbesito_mod" differs from the partner import header "kezbesitesi_mod" by its middle
        /// part.
        /// </summary>
        public const string KERESES_EXPORT_KEZBMOD = ("kezbesito_mod");
        public const string KERESES_EXPORT_KEZBHELY = ("kezbesito_hely");
        public const string KERESES_EXPORT_MERETX = ("meretX");
        public const string KERESES_EXPORT_MERETY = ("meretY");
        public const string KERESES_EXPORT_MERETZ = ("meretZ");
        /// <summary>
        /// "feladas_datuma" appears in no other column set in this class.
        /// </summary>
        public const string KERESES_EXPORT_FELADAS_DATUMA = ("feladas_datuma");
        public const string KERESES_EXPORT_MASOLATOK_SZAMA = ("masolatok_szama");
        public const string KERESES_EXPORT_INVERZ_MASOLAT = ("inverz_masolat");
        public const string KERESES_EXPORT_FIXNAP = ("fix_kezbesitesi_nap");
        public const string KERESES_EXPORT_HULLADEK = ("hulladek");

        #endregion Keresés export

        #region Torzsadat letoltes tipusok

        /// <summary>
        /// Four master-data type codes with the "TA_" prefix; none equals a download type below,
        /// which all start "DL_".
        /// </summary>
        public const string TORZSADAT_TIPUS_CIMADAT = "TA_CIMADATOK";
        public const string TORZSADAT_TIPUS_DIJADATOK = "TA_DIJADATOK";
        public const string TORZSADAT_TIPUS_RAGSZAM_TARTOMANY = "TA_RAGSZAM_TARTOMANY";
        public const string TORZSADAT_TIPUS_UGYFEL_ADATOK = "TA_UGYFEL_ADATOK";

        #endregion Torzsadat letoltes tipusok

        #region Letoltesek tipusai

        /// <summary>
        /// Download type codes. Each of the ten DL_GLOBAL_ constants has a FILENEV_ counterpart by
        /// name (for example LETOLTES_GLOBAL_IRANYITOSZAM and FILENEV_IRSZ); no mapping between
        /// them is defined here, and LETOLTES_TORZS and LETOLTES_SOFTWARE have no file name.
        /// </summary>
        public const string LETOLTES_TORZS = "DL_TORZS";
        public const string LETOLTES_GLOBAL_CIMADAT = "DL_GLOBAL_CIM";
        public const string LETOLTES_GLOBAL_IRANYITOSZAM = "DL_GLOBAL_IRSZ";
        public const string LETOLTES_GLOBAL_JELLEG = "DL_GLOBAL_JELLEG";
        public const string LETOLTES_GLOBAL_KOZTERULET = "DL_GLOBAL_KOZT";
        public const string LETOLTES_GLOBAL_KORZETSZAMOK = "DL_GLOBAL_KORZSZ";
        public const string LETOLTES_GLOBAL_IDOABLAKOK = "DL_GLOBAL_IDOABL";
        public const string LETOLTES_GLOBAL_HULLADEKOK = "DL_GLOBAL_HULLADEK";
        public const string LETOLTES_GLOBAL_ORSZAGOK = "DL_GLOBAL_ORSZAGOK";
        public const string LETOLTES_GLOBAL_VALUTAK = "DL_GLOBAL_VALUTAK";

        /// <summary>
        /// Set apart by a blank line but still a DL_GLOBAL_ code; its file name is
        /// FILENEV_VALASZTASOK.
        /// </summary>
        public const string LETOLTES_GLOBAL_VALASZTASOK = "DL_GLOBAL_VALASZTASOK";

        public const string LETOLTES_SOFTWARE = "DL_SOFT";

        #endregion Letoltesek tipusai

        #region Torzsadat fajlnevek

        /// <summary>
        /// File names already end in ".xml" and use mixed case, so appending an extension would
        /// give names such as "Cimadatok.xml.xml", and on a case-sensitive file system
        /// "cimadatok.xml" would be a different file.
        /// </summary>
        public const string FILENEV_CIMADATOK = "Cimadatok.xml";
        public const string FILENEV_IDOABLAKOK = "Idoablakok.xml";
        public const string FILENEV_HULLADEKOK = "Hulladekok.xml";
        public const string FILENEV_IRSZ = "Iranyitoszamok.xml";
        public const string FILENEV_JELLEG = "Jellegek.xml";
        public const string FILENEV_KOZTERULET = "Kozteruletek.xml";
        public const string FILENEV_KORZETSZAMOK = "Korzetszamok.xml";
        public const string FILENEV_ORSZAGOK = "Orszagok.xml";
        public const string FILENEV_VALUTAK = "Valutak.xml";

        public const string FILENEV_VALASZTASOK = "Valasztasok.xml";

        #endregion Torzsadat fajlnevek

        /// <summary>
        /// Ablak méret beállítás kulcsa
        /// </summary>
        public const string ABLAK_MERET = "ABLAK_MERET";

        /// <summary>
        /// LEZARASPDF_MENTESIUTVONAL
        /// </summary>
        public const string LEZARAS_PDF_MENTESIUTVONAL = "LEZARAS_PDF_MENTESIUTVONAL";

        /// <summary>
        /// TERTIVEVENYPDF_MENTESIUTVONAL
        /// </summary>
        public const string TERTIVEVENY_PDF_MENTESIUTVONAL = "TERTIVEVENY_PDF_MENTESIUTVONAL";

        /// <summary>
        /// Regular spression csak email-ekre lt
        /// </summary>
        public const string EmailRegexp = @"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$";

        /// <summary>
        /// Regular spression csak (";" -vel elválasztott emailek)ra lt
        /// </summary>
        public const string EmailCCRegexp = @"^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$";

        /// <summary>
        /// Standard .NET file dialog filter: description and pattern pairs separated by '|', giving
        /// four entries (xls, xlsx, csv, xml) that a dialog's one-based FilterIndex selects from.
        /// Each entry lists a single extension, so there is no entry that shows all four types at
        /// once.
        /// </summary>
        public const string FILEDIALOGFILTER_XLS_XLSX_CSV_XML = @" Excel állományok (*.xls)|*.xls|Excel állományok (*.xlsx)|*.xlsx|CSV állományok (*.csv)|*.csv|XML állományok (*.xml)|*.xml";
    }
}
