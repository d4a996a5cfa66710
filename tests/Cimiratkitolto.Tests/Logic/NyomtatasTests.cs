using System;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Xml.Linq;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Cimirat;
using Cimiratkitolto.Logic.Nyomtatvanyok;
using Cimiratkitolto.Model;
using Xunit;

namespace Cimiratkitolto.Tests.Logic
{
    /// <summary>
    /// Labels (C6), return receipts (C7) and closing a list with its forms (C8), called as
    /// KuldemenyListaViewModel (its PDF and print workers, TertivevenyDialogModel, the close command
    /// and its form printing) calls the Logic; the printer device is 004's spool stand-in.
    /// </summary>
    [Collection("Logic")]
    public class NyomtatasTests : IDisposable
    {
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        internal static string PdfSzoveg(string fajl)
        {
            using (var pdf = UglyToad.PdfPig.PdfDocument.Open(fajl))
                return string.Join("\n", pdf.GetPages().Select(p => p.Text));
        }

        /// <summary>
        /// The printer App.GetPrinterSettings hands over (the print dialog's choice). Mono loads a named
        /// printer's settings from CUPS when the name is set, and there is none here, so the name goes in
        /// as the dialog would leave it.
        /// </summary>
        internal static PrinterSettings Nyomtato(short peldany)
        {
            var ps = new PrinterSettings { Copies = peldany };
            typeof(PrinterSettings).GetField("printer_name", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(ps, "Nyomtató " + Guid.NewGuid().ToString("N"));
            return ps;
        }

        /// <summary>The spooled job of a printer (PdfPrinter prints on a background task): its options and its text.</summary>
        internal static (XElement Opciok, string Szoveg) Nyomtatvany(string nyomtato)
        {
            string spool = Path.Combine(Path.GetTempPath(), "BelleTorSpool");
            for (int i = 0; i < 100; i++)
            {
                var opciok = Directory.Exists(spool) ? Directory.GetFiles(spool, "*.xml").Select(XElement.Load).FirstOrDefault(x => (string)x.Attribute("printer") == nyomtato) : null;
                if (opciok != null)
                    return (opciok, PdfSzoveg(Path.Combine(spool, (string)opciok.Attribute("file"))));
                Thread.Sleep(100);
            }
            throw new TimeoutException(nyomtato);
        }

        [Fact]
        public void C6_CimiratPdfEsNyomtato_CimzettEsRagszamAPapiron()
        {
            var cimzett = BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2");
            BelfoldiJegyzekTests.KuldemenyRogzites(BelfoldiJegyzekTests.JegyzekNyitas(false), cimzett, 3000);
            var jegyzek = BelfoldiKuldemenyTests.NyitottLista();
            var kuldemeny = jegyzek.Kuldemenyek.Single();

            // PDFWorker: the labels into <chosen folder>\<time>.
            string fajl = string.Format("{0}\\{1}", Path.Combine(_ceg.Mappa, "cimiratok"), DateTime.Now.ToString("yyyyMMdd_HHmmss"));
            var pdfManager = new CimiratManager(new QrKodManager(null)) { Kuldemenyek = jegyzek.Kuldemenyek.ToList() };
            pdfManager.PDFKeszites(fajl, CimiratManager.NyomtatandoCimiratTipus.Normal, CimiratManager.NyomtatandoCimiratTipus.Inverz, CimiratManager.NyomtatandoCimiratTipus.Netcsomag);
            string szoveg = PdfSzoveg(fajl.Replace('\\', Path.DirectorySeparatorChar));
            Assert.Contains("Kiss Anna", szoveg);
            Assert.Contains(kuldemeny.Azonosito, szoveg.Replace(" ", ""));

            // PrintWorker: normal labels to the A4 label printer, then the status saved with the list.
            var manager = new CimiratManager(new QrKodManager(null)) { Kuldemenyek = jegyzek.Kuldemenyek.ToList() };
            Assert.True(manager.IsVanNormalKuldemeny);
            var nyomtato = Nyomtato(2);
            manager.Nyomtatas(nyomtato, CimiratManager.NyomtatandoCimiratTipus.Normal);
            kuldemeny.CimiratStatusz = Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
            jegyzek.Save();

            var nyomtatvany = Nyomtatvany(nyomtato.PrinterName);
            Assert.Equal("2", (string)nyomtatvany.Opciok.Attribute("copies"));
            Assert.Contains("Kiss Anna", nyomtatvany.Szoveg);
            Assert.Equal(Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva, BelfoldiKuldemenyTests.NyitottLista().Kuldemenyek.Single().CimiratStatusz);
        }

        [Fact]
        public void C7_TertivevenyPdfEsNyomtato()
        {
            var cimzett = BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2");
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, cimzett, 3000, "K_TEV");
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Nagy Béla", "1051", "Budapest", "Nádor", "utca", "5"), 900);
            jegyzek = BelfoldiKuldemenyTests.NyitottLista();

            // TertivevenyDialogModel.Nyomtatas: only the shipments with a return receipt.
            var tertivevenyesek = jegyzek.Kuldemenyek.Where(k => k.Kulonszolgaltatasok.Contains("K_TEV")).ToList();
            Assert.Equal("Kiss Anna", tertivevenyesek.Single().CimzettNev);
            var beallitas = new BeallitasokManager().GetTertivevenyBeallitasok();

            // PDFKeszites
            var pdf = new TertivevenyManager(new QrKodManager(null)) { Landscape = !beallitas.IsAllo };
            foreach (var k in tertivevenyesek)
                pdf.AddKuldemeny(k, beallitas.XEltolas, beallitas.YEltolas);
            var datum = DateTime.Now.ToString("yyyyMMdd_HHmmss");
            string fajl = string.Format("{0}\\{1}\\tertiveveny_{2}.pdf", _ceg.Mappa, datum, datum);
            pdf.MentesEgyPdfbe(fajl);
            string szoveg = PdfSzoveg(fajl.Replace('\\', Path.DirectorySeparatorChar));
            Assert.Contains("Kiss Anna", szoveg);
            Assert.Contains("Feladó Kft", szoveg);
            Assert.DoesNotContain("Nagy Béla", szoveg);

            // StartPrinting
            var nyomtato = Nyomtato(1);
            var manager = new TertivevenyManager(new QrKodManager(null)) { Landscape = !beallitas.IsAllo };
            foreach (var k in tertivevenyesek)
                manager.AddKuldemeny(k, beallitas.XEltolas, beallitas.YEltolas);
            manager.Nyomtatas(nyomtato);
            foreach (var k in tertivevenyesek)
                k.TertivevenyStatusz = Kuldemeny.TertivevenyNyomtatasiStatus.Nyomtatva;
            tertivevenyesek[0].Feladojegyzek.Save();

            var nyomtatvany = Nyomtatvany(nyomtato.PrinterName);
            Assert.Equal("1", (string)nyomtatvany.Opciok.Attribute("pages"));
            Assert.Contains("Kiss Anna", nyomtatvany.Szoveg);
            Assert.Equal(Kuldemeny.TertivevenyNyomtatasiStatus.Nyomtatva, BelfoldiKuldemenyTests.NyitottLista().Kuldemenyek.Single(k => k.CimzettNev == "Kiss Anna").TertivevenyStatusz);
        }
            [Fact]
        public void C8_JegyzekLezarasaEsNyomtatvanyaiPdfben()
        {
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 3000, "K_TER");
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Nagy Béla", "1051", "Budapest", "Nádor", "utca", "5"), 900);
            jegyzek = BelfoldiKuldemenyTests.NyitottLista();
            foreach (var k in jegyzek.Kuldemenyek)
                k.CimiratStatusz = Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
            jegyzek.Save();

            // JegyzekLezarasPDFExecute
            Assert.True(jegyzek.IsLezarhato());
            jegyzek.Lezar();
            var now = DateTime.Now;
            string Fajl(string nev) => string.Format("{0}\\{1}\\{2}_{3}.pdf", _ceg.Mappa, now.ToString("yyyyMMdd_HHmmss"), nev, jegyzek.Id);
            var nemInverzek = jegyzek.Kuldemenyek.Where(k => !k.IsInverz).ToList();
            var osszesito = new JegyzekOsszesitoNyomtatvanyManager { Felado = jegyzek.FeladoNev, FeladoTeljesCim = string.Format("{0} {1} {2}", jegyzek.FeladoIranyitoszam, jegyzek.FeladoTelepules, jegyzek.FeladoTeljeKozelebbiCim),
                FelvevoPostahelyNev = jegyzek.FelvevoHelyMegnevezes, FizMod = jegyzek.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes" };
            osszesito.Idoszak = string.Format("{0} - {1}", jegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"), jegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm"));
            osszesito.MegallapodasAzonosito = jegyzek.Megallapodas.Azonosito;
            osszesito.VevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;
            osszesito.Datum = jegyzek.Feladas.ToString("yyyy.MM.dd");
            osszesito.Setkuldemenyek(nemInverzek);
            osszesito.MentesEgyPdfbe(Fajl("Összesítő"));
            var lista = new JegyzekNyomtatvanyManager { Felado = jegyzek.FeladoNev, FeladoTeljesCim = osszesito.FeladoTeljesCim, FelvevoPostahelyNev = jegyzek.FelvevoHelyMegnevezes, FizMod = osszesito.FizMod };
            lista.Idoszak = osszesito.Idoszak;
            lista.MegallapodasAzonosito = jegyzek.Megallapodas.Azonosito;
            lista.VevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;
            lista.Datum = osszesito.Datum;
            lista.Setkuldemenyek(nemInverzek);
            lista.MentesEgyPdfbe(Fajl("Jegyzék"));

            var lezart = FeladojegyzekManager.Instance.GetLezartJegyzekek().Single(j => j.Id == jegyzek.Id);
            Assert.Equal(FeladojegyzekAllapot.Lezart, lezart.Allapot);
            Assert.NotNull(lezart.Zaras);
            Assert.Null(FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(false));
            string osszesitoSzoveg = PdfSzoveg(Fajl("Összesítő").Replace('\\', Path.DirectorySeparatorChar));
            Assert.Contains("Feladó Kft", osszesitoSzoveg);
            Assert.Contains("4300", osszesitoSzoveg); // 2800 + 1500
            string listaSzoveg = PdfSzoveg(Fajl("Jegyzék").Replace('\\', Path.DirectorySeparatorChar));
            Assert.Contains("Kiss Anna", listaSzoveg);
            Assert.Contains("Nagy Béla", listaSzoveg);
        }
    }
}
