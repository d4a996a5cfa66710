/*
 * Two tests run against the shared Logic collection, each in a fresh TesztCeg that Dispose
 * releases. The first builds an open international list with one Serbian item marked printed. It
 * closes the list inside EfjTests.EfjGeneralas while a NemzetkoziGenerator writes the file, then
 * checks the single XML and the reloaded closed list's EfjStatus. The second records two items and
 * runs the filter that Kereses rebuilds. It checks that empty text, a town and an identifier each
 * select the expected recipient names.
 */
using System;
using System.IO;
using System.Linq;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Efj;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.KuldemenyekPartnerek;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.NemzetkoziKuldemenyekPartnerek
{
    /// <summary>
    /// C9 international: NemzetkoziKuldemenyListaViewModel.JegyzekLezarasExecute (IsLezarhato, Lezar, then
    /// its NemzetkoziGenerator's Start) with the "Adathordozo" channel. E1 international:
    /// NemzetkoziKeresesViewModel.Kereses with NemzetkoziKeresesPanelEgyszeruViewModel's condition.
    /// </summary>
    [Collection("Logic")]
    public class NemzetkoziEfjKeresesTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new class instance for each test, so every test gets its own TesztCeg and
        /// Dispose releases it when that test ends.
        /// </summary>
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        /// <summary>An open international list with one item to Serbia, its label printed (the PDF worker's status).</summary>
        private static NemzetkoziFeladojegyzek ListaEgyKuldemennyel(string nev)
        {
            NemzetkoziJegyzekTests.KuldemenyVarazslo(NemzetkoziJegyzekTests.JegyzekNyitas(), NemzetkoziJegyzekTests.PartnerMentes(nev, "RS", "11000", "Beograd", "Knez Mihailova 1"), 800);
            // The list is fetched again after the wizard has recorded the item, and Save writes
            // the changed print statuses back.
            var jegyzek = NemzetkoziJegyzekTests.NyitottLista();
            foreach (var k in jegyzek.Kuldemenyek)
                k.CimiratStatusz = NemzetkoziKuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
            jegyzek.Save();
            return jegyzek;
        }

        [Fact]
        public void C9_NemzetkoziEfj_AdathordozoraMentve()
        {
            // The name has letters outside Latin-1, and the XML check below expects them back
            // unchanged in cimzett_nev.
            var jegyzek = ListaEgyKuldemennyel("Đorđe Šić");
            var celMappa = Path.Combine(_ceg.Mappa, "EFJ");

            // EfjGeneralas gets the generator as a factory and the closing step as a callback. The
            // callback asserts IsLezarhato before Lezar, so a list that cannot be closed fails at
            // that point and not inside generation.
            var fajlok = EfjTests.EfjGeneralas(celMappa, () => new NemzetkoziGenerator(jegyzek), () => { Assert.True(jegyzek.IsLezarhato()); jegyzek.Lezar(); });

            var fajl = Assert.Single(fajlok);
            Assert.Matches(@"^mpefj_12345678_\d{12}_N001\.xml$", Path.GetFileName(fajl));
            var xml = EfjTests.Beolvas(fajl);
            // The sender name and the agreement value must each occur exactly once in the XML, or
            // Single throws.
            Assert.Equal(("Feladó Kft", TesztCeg.NemzetkoziMegallapodas), ((string)xml.Descendants("felado_nev").Single(), (string)xml.Descendants("felado_megallapodas").Single()));
            var csomag = xml.Descendants("nemz_csomag").Single();
            var kuldemeny = jegyzek.Kuldemenyek.Single();
            Assert.Equal((kuldemeny.Azonosito, "Đorđe Šić", "RS", "800"), ((string)csomag.Element("azonosito"), (string)csomag.Element("cimzett_nev"), (string)csomag.Element("cimzett_orszagkod"), (string)csomag.Element("suly")));
            // The customs block is matched as raw text, so any element inside vam_adatok that
            // contains "Könyv" satisfies the check.
            Assert.Contains("Könyv", xml.Descendants("vam_adatok").Single().ToString());
            // ReloadUow runs before the read, so EfjStatus comes from the reloaded closed list and
            // not from the jegyzek object the test holds.
            NemzetkoziFeladojegyzekManager.Instance.ReloadUow();
            Assert.Equal(EfjAllapot.Adathordozo, NemzetkoziFeladojegyzekManager.Instance.GetLezartJegyzekek().Single().EfjStatus);
            // The folder returned by GetEfjFolder is deleted recursively with everything
            // generation wrote into it.
            Directory.Delete(jegyzek.GetEfjFolder(), true);
        }

        /// <summary>NemzetkoziKeresesPanelEgyszeruViewModel.GetFeltetel (the fields the test's items fill).</summary>
        private static string[] Kereses(string szoveg)
        {
            // The constructor flag is true only for empty text. Kereses("") returning both names
            // shows that this start matches every item, while for other text the three Or clauses
            // decide.
            var feltetel = new ExpressionBuilder<NemzetkoziKuldemeny>(string.IsNullOrEmpty(szoveg));
            if (!string.IsNullOrEmpty(szoveg))
            {
                // Each clause checks its field for null and compares upper-cased text, so "wien"
                // matches "Wien". An item matching any one of the three fields is kept.
                feltetel.Or(k => k.CimzettNev != null && k.CimzettNev.ToUpper().Contains(szoveg.ToUpper()));
                feltetel.Or(k => k.CimzettTelepules != null && k.CimzettTelepules.ToUpper().Contains(szoveg.ToUpper()));
                feltetel.Or(k => k.Azonosito != null && k.Azonosito.ToUpper().Contains(szoveg.ToUpper()));
            }
            // The range runs from midnight 14 days back to today plus 0.999 days. That is 86313.6
            // seconds, so the range ends at 23:58:33.6 tonight.
            return new NemzetkoziKuldemenyManager().GetKuldemenyek(DateTime.Now.Date.AddDays(-14), DateTime.Now.Date.AddDays(0.999), feltetel.GetExpression())
                .Select(k => k.CimzettNev).OrderBy(n => n).ToArray();
        }

        [Fact]
        public void E1_NemzetkoziKuldemenyKereses()
        {
            var jegyzek = NemzetkoziJegyzekTests.JegyzekNyitas();
            NemzetkoziJegyzekTests.KuldemenyVarazslo(jegyzek, NemzetkoziJegyzekTests.PartnerMentes("John Smith", "RS", "11000", "Beograd", "Knez Mihailova 1"), 800);
            // The second item goes onto the list fetched with NyitottLista, so both items end up
            // on the same open list.
            NemzetkoziJegyzekTests.KuldemenyVarazslo(NemzetkoziJegyzekTests.NyitottLista(), NemzetkoziJegyzekTests.PartnerMentes("Anna Huber", "AT", "1010", "Wien", "Graben 1"), 500);

            Assert.Equal(new[] { "Anna Huber", "John Smith" }, Kereses(""));
            Assert.Equal(new[] { "Anna Huber" }, Kereses("wien"));
            // The identifier is read from the stored list, so the search uses the value the item
            // was actually given.
            var azonosito = NemzetkoziJegyzekTests.NyitottLista().Kuldemenyek.Single(k => k.CimzettNev == "John Smith").Azonosito;
            Assert.Equal(new[] { "John Smith" }, Kereses(azonosito));
        }
    }
}
