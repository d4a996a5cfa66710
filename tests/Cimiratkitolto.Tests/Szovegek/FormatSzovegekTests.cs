/*
 * For each resource key and the number of arguments its callers pass, formats the localized UI
 * text with numbered marker arguments. It then checks that the result begins with the key and
 * shows every marker.
 */
using System.Linq;
using Cimiratkitolto.Logic.Common;
using Xunit;

namespace Cimiratkitolto.Tests.Szovegek
{
    /// <summary>
    /// The Strings texts its callers fill with string.Format (Cimiratkitolto.exe's resources, looked up as the program does):
    /// each keeps its key and shows every argument its callers pass.
    /// </summary>
    public class FormatSzovegekTests
    {
        [Fact]
        public void MindenArgumentumMegjelenik()
        {
            // Each pair is a key and the number of arguments string.Format gets for it;
            // A_FORINT_FELETT_MINDEN_B_FORINT_UTAN_C_FORINT, for example, takes 3.
            var kulcsok = new (string Kulcs, int Db)[]
            {
                ("ARCHIVALASFIGYELMEZTETES", 1), ("AUTO_IMPORT_BETOLTES", 1), ("AUTO_IMPORT_FELADOJEGYZEK", 1), ("AUTO_IMPORT_IMPORTALT", 1),
                ("AUTO_IMPORT_JAVITOTT", 1), ("AUTO_IMPORT_TOROLT", 1), ("AUTO_IMP_FILE_FAILED", 1), ("AUTO_IMP_FILE_READ_ERROR", 1),
                ("AUTO_IMP_FILE_START", 1), ("AUTO_IMP_FILE_SUCCESS", 1), ("A_FORINT_FELETT_MINDEN_B_FORINT_UTAN_C_FORINT", 3),
                ("BIZTONSAGIMENTESSIKERES", 1), ("BIZTONSAGIMENTESSIKERTELEN", 1), ("DECVALIDATIONRES2", 3), ("DIJT_ALAPDIJ_SZOR_01", 1),
                ("DIJT_DB_PER_CIMZETT_01", 2), ("DIJT_FT_FELETT_MINDEN_FT_UTAN_FT_01", 3), ("DIJT_FT_IG_01", 1), ("DIJT_MINDEN_FT_UTAN_FT_01", 2),
                ("DIJT_ORAS_01", 2), ("EF_FELVEVE", 3), ("EF_HIBAA", 4), ("EF_HIBAS_EMAIL_KULDES", 4), ("EF_KULDES", 3), ("EF_SIKERESENA", 3),
                ("ERVENYTELEN_ADATSZERKEZET", 1), ("E_UTDIJ_MAXIMUM_KARAKTER", 1), ("HIBAS_IMPORT_INVERZMASOLAT_DB", 2), ("HIBAS_IMPORT_MASOLAT_DB", 2),
                ("HTML_NAGY", 1), ("INTVALIDATIONRES2", 3), ("JELSZONAK_MINIMUM_KARAKTER", 1), ("MAPPA_LETREHOZASA", 1), ("NINCS_DIJADAT", 1),
                ("PARTNERIMPORT_HIBAS_TETELEK", 1), ("PartnerNevMaximumXKarakterLehet", 1), ("QR_FELHASZNALHATO_KARAKTEREK_OSSZES", 1),
                ("QR_KOD_CONTENT_LENGTH", 1), ("VAN_MAS_BEJELNTKEZETT_FELHASZNALO", 1), ("VERZIO_NEV", 1), ("VISSZA_ALLITAS_MEGEROSITES", 1),
            };
            foreach (var (kulcs, db) in kulcsok)
            {
                // Makes markers from <arg0> up to the count, so DIJT_ORAS_01 gets <arg0> and
                // <arg1>.
                var argumentumok = Enumerable.Range(0, db).Select(i => "<arg" + i + ">").ToArray();
                // string.Format throws FormatException when the text refers to an index at or past
                // the count. A placeholder that the text leaves out passes Format but then fails
                // the Contains check.
                var szoveg = string.Format(Lokalizacio.Instance.GetUIString(kulcs), argumentumok);
                // The looked-up text must begin with the key itself.
                Assert.StartsWith(kulcs, szoveg);
                Assert.All(argumentumok, a => Assert.Contains(a, szoveg));
            }
        }
    }
}
