/*
 * Checks that closing a domestic list and running its EFJ generator with the storage-media channel
 * writes one XML file, and checks the tracking link for a shipment. EfjGeneralas drives the run in
 * a fixed order: it saves the settings, calls the close action, builds the generator, hooks its
 * events, starts it and then collects every XML file under the target folder. C9 records one
 * shipment, runs that helper and reads the file back. It checks the folder depth, the file name,
 * the sender and parcel fields, the list's EFJ status and the copy kept in the list's own EFJ
 * folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Efj;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.KuldemenyekPartnerek
{
    /// <summary>
    /// C9 with the "Adathordozo" channel: the list is closed as KuldemenyListaViewModel.JegyzekLezarasExecute
    /// closes it (Lezar), then its Generator is started; the XML lands in EFJKULD_CELMAPPA\&lt;user&gt;\&lt;time&gt;.
    /// C14: the tracking link the list view opens.
    /// </summary>
    [Collection("Logic")]
    public class EfjTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own TesztCeg, which
        /// Dispose releases.
        /// </summary>
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        /// <summary>The EFJ settings as the settings dialog saves them, the close, then Generator.Start as the list view model runs it.</summary>
        internal static string[] EfjGeneralas(string celMappa, Func<EfjGenerator> generator, Action lezar)
        {
            // The settings are saved before the close and before the generator is built, so both
            // see the storage-media channel and this target folder.
            new BeallitasokManager().SaveEfjKuldesBeallitas(new EfjKuldesBeallitas { Csatorna = EfjCsatorna.Adathordozo, CelMappa = celMappa, EFJAutoKuldes = true });
            lezar();
            var gen = generator();
            bool kesz = false;
            // A wizard request fails the test at once rather than leaving the run waiting on a
            // dialog.
            gen.WizardRequested += (s, e) => Assert.Fail("a beállítás varázsló nem kellene");
            gen.Completed += (s, e) => kesz = true;
            gen.Start();
            // The flag is read straight after Start, so the helper passes only if Completed is
            // raised before Start returns.
            Assert.True(kesz);
            // The search is recursive because the file is written two folder levels below the
            // target.
            return Directory.GetFiles(celMappa, "*.xml", SearchOption.AllDirectories);
        }

        internal static XDocument Beolvas(string fajl) => XDocument.Load(fajl); // in the encoding the file declares

        [Fact]
        public void C9_BelfoldiEfj_AdathordozoraMentve()
        {
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            var cimzett = BelfoldiJegyzekTests.PartnerMentes("Kovács Éva", "1011", "Budapest", "Fő", "utca", "2");
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, cimzett, 3000, "K_TER");
            var celMappa = Path.Combine(_ceg.Mappa, "EFJ");

            var fajlok = EfjGeneralas(celMappa, () => new Generator(jegyzek), jegyzek.Lezar);

            var fajl = Assert.Single(fajlok);
            // The first GetDirectoryName drops the file name and the second drops the time folder,
            // which leaves the user folder under the target.
            Assert.Equal(Path.Combine(celMappa, "Teszt Kft"), Path.GetDirectoryName(Path.GetDirectoryName(fajl)));
            // The name holds the sender code, a 12-digit stamp and the sequence N001.
            Assert.Matches(@"^mpefj_12345678_\d{12}_N001\.xml$", Path.GetFileName(fajl));
            var xml = Beolvas(fajl);
            Assert.Equal(("Feladó Kft", TesztCeg.Megallapodas, "12345678"), ((string)xml.Descendants("felado_nev").Single(), (string)xml.Descendants("felado_megallapodas").Single(), (string)xml.Descendants("felado_vevokod").Single()));
            var csomag = xml.Descendants("posta_csomag").Single();
            var kuldemeny = new Feladojegyzek(jegyzek.Id).Kuldemenyek.Single();
            Assert.Equal((kuldemeny.Azonosito, "Kovács Éva", "1011", "3000"), ((string)csomag.Element("azonosito"), (string)csomag.Element("cimzett_nev"), (string)csomag.Element("cimzett_irsz"), (string)csomag.Element("suly")));
            Assert.Contains("K_TER", (string)csomag.Element("kulonszolgok"));
            Assert.Equal(EfjAllapot.Adathordozo, new Feladojegyzek(jegyzek.Id).EfjStatus);
            // The generated file must also be present under the same name in the list's own EFJ
            // folder.
            Assert.True(File.Exists(Path.Combine(jegyzek.GetEfjFolder(), Path.GetFileName(fajl))));
            Directory.Delete(jegyzek.GetEfjFolder(), true);
        }

        [Fact]
        public void C14_NyomkovetesLink_AKuldemenyAzonositojaval()
        {
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            var kuldemeny = BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 500);

            // The link is the fixed address with the shipment's short ragszám appended as the ids
            // value.
            Assert.Equal("https://posta.hu/ugyfelszolgalat/nyomkovetes?ids=" + kuldemeny.RagszamRovid, BeallitasokManager.NyomkovetesURL(kuldemeny.RagszamRovid));
        }
    }
}
