using System;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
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
    /// and its form printing) calls the Logic; the printer device is ceTe.BelleTor.Printing's spool stand-in.
    /// The printer tests need cupsd with the printer "Teszt" (.ci/run starts and adds them).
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
        /// The printer App.GetPrinterSettings hands over (the print dialog's choice): the CUPS printer "Teszt",
        /// which .ci/run adds (cupsd running; Mono takes a printer name only when CUPS knows it).
        /// </summary>
        internal static PrinterSettings Nyomtato(short peldany) => new PrinterSettings { PrinterName = "Teszt", Copies = peldany };

        /// <summary>The jobs that <paramref name="nyomtatas"/> spools (PdfPrinter prints on a background task): their options and text.</summary>
        internal static List<(XElement Opciok, string Szoveg)> Nyomtatvanyok(Action nyomtatas, int db)
        {
            string spool = Path.Combine(Path.GetTempPath(), "BelleTorSpool");
            Directory.CreateDirectory(spool);
            var elotte = Directory.GetFiles(spool, "*.xml");
            nyomtatas();
            for (int i = 0; i < 100 && Directory.GetFiles(spool, "*.xml").Except(elotte).Count() < db; i++)
                Thread.Sleep(100);
            var uj = Directory.GetFiles(spool, "*.xml").Except(elotte).Select(XElement.Load).ToList();
            Assert.Equal(db, uj.Count);
            Assert.All(uj, x => Assert.Equal("Teszt", (string)x.Attribute("printer")));
            return uj.Select(x => (x, PdfSzoveg(Path.Combine(spool, (string)x.Attribute("file"))))).ToList();
        }

        /// <summary>
        /// The form methods of KuldemenyListaViewModel and LezartFeladoJegyzekListaViewModel (OsszesitoJegyzekNyomtatasa,
        /// JegyzekNyomtatasa, RaklaposJegyzekNyomtatasa): the header from the closed list, the non-inverse shipments (that pass the filter).
        /// </summary>
        internal static T Urlap<T>(Feladojegyzek j, Func<Kuldemeny, bool> szuro = null) where T : new()
        {
            dynamic urlap = new T();
            urlap.Felado = j.FeladoNev;
            urlap.FeladoTeljesCim = string.Format("{0} {1} {2}", j.FeladoIranyitoszam, j.FeladoTelepules, j.FeladoTeljeKozelebbiCim);
            urlap.FelvevoPostahelyNev = j.FelvevoHelyMegnevezes;
            urlap.FizMod = j.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes";
            urlap.Idoszak = string.Format("{0} - {1}", j.Nyitas.ToString("yyyy.MM.dd HH:mm"), j.Zaras.Value.ToString("yyyy.MM.dd HH:mm"));
            urlap.MegallapodasAzonosito = j.Megallapodas.Azonosito;
            urlap.VevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;
            urlap.Datum = j.Feladas.ToString("yyyy.MM.dd");
            urlap.Setkuldemenyek(j.Kuldemenyek.Where(k => !k.IsInverz && (szuro == null || szuro(k))).ToList());
            return urlap;
        }

        /// <summary>The forms' print branch: the dialog's printer (copies preset), a configured automatic copy count over it, the printer's orientation.</summary>
        internal static void Nyomtat(dynamic urlap, short dialogPeldany, int automatikusPeldany)
        {
            var ps = Nyomtato(dialogPeldany);
            if (automatikusPeldany > 0)
                ps.Copies = (short)automatikusPeldany;
            urlap.Landscape = ps.DefaultPageSettings.Landscape;
            urlap.Nyomtatas(ps);
        }

        /// <summary>RaklaposJegyzekNyomtatasa's filter: delivered on a pallet or with individual handling.</summary>
        internal static bool Raklapos(Kuldemeny k) => k.KezbHely == "RA" || k.Kulonszolgaltatasok.Contains("K_EKE") || k.Kulonszolgaltatasok.Contains("K_EXT");

        /// <summary>Kiss Anna (3000 g, K_TER: 2800) and Nagy Béla (900 g, 1500 and its extras) recorded, their labels printed, the list closed as the close commands close it.</summary>
        private static Feladojegyzek LezartJegyzek(params string[] nagyBelaKulonszolgaltatasai)
        {
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 3000, "K_TER");
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Nagy Béla", "1051", "Budapest", "Nádor", "utca", "5"), 900, nagyBelaKulonszolgaltatasai);
            jegyzek = BelfoldiKuldemenyTests.NyitottLista();
            foreach (var k in jegyzek.Kuldemenyek)
                k.CimiratStatusz = Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
            jegyzek.Save();
            Assert.True(jegyzek.IsLezarhato());
            jegyzek.Lezar();
            return jegyzek;
        }

        [Fact]
        public void C6_CimiratPdfEsNyomtato_CimzettEsRagszamAPapiron()
        {
            var cimzett = BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2");
            var felvett = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(felvett, cimzett, 3000);
            BelfoldiJegyzekTests.KuldemenyRogzites(felvett, BelfoldiJegyzekTests.PartnerMentes("Nagy Béla", "1051", "Budapest", "Nádor", "utca", "5"), 900);
            var jegyzek = BelfoldiKuldemenyTests.NyitottLista();
            var kuldemeny = jegyzek.Kuldemenyek.Single(k => k.CimzettNev == "Kiss Anna");

            // PDFWorker: the selected labels into <chosen folder>\<time>.pdf, Nagy Béla's a return label.
            // The return labels' own files go to the label folder of the settings.
            var bm = new BeallitasokManager();
            var beallitas = bm.GetCimiratNyomtatasBeallitas();
            beallitas.sCimiratMentesiUtvonal = Path.Combine(_ceg.Mappa, "kepek");
            bm.SaveCimiratNyomtatasBeallitas(beallitas);
            var kijelolt = BelfoldiKuldemenyTests.NyitottLista().Kuldemenyek.ToList();
            kijelolt.Single(k => k.CimzettNev == "Nagy Béla").IsInverz = true;
            string mappa = Path.Combine(_ceg.Mappa, "cimiratok");
            string fajl = string.Format("{0}\\{1}.pdf", mappa, DateTime.Now.ToString("yyyyMMdd_HHmmss"));
            var pdfManager = new CimiratManager(new QrKodManager(null)) { Kuldemenyek = kijelolt };
            pdfManager.PDFKeszites(fajl, CimiratManager.NyomtatandoCimiratTipus.Normal, CimiratManager.NyomtatandoCimiratTipus.Inverz, CimiratManager.NyomtatandoCimiratTipus.Netcsomag);
            Assert.All(Directory.GetFiles(mappa), f => Assert.EndsWith(".pdf", f));
            string szoveg = string.Join("\n", Directory.GetFiles(mappa).Select(PdfSzoveg));
            Assert.Contains("Kiss Anna", szoveg);
            Assert.All(kijelolt, k => Assert.Contains(k.Azonosito, szoveg.Replace(" ", "")));

            // PrintWorker: normal labels to the A4 label printer, then the status saved with the list.
            var manager = new CimiratManager(new QrKodManager(null)) { Kuldemenyek = jegyzek.Kuldemenyek.ToList() };
            Assert.True(manager.IsVanNormalKuldemeny);
            var nyomtatvany = Nyomtatvanyok(() => manager.Nyomtatas(Nyomtato(2), CimiratManager.NyomtatandoCimiratTipus.Normal), 1).Single();
            kuldemeny.CimiratStatusz = Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
            jegyzek.Save();

            Assert.Equal("2", (string)nyomtatvany.Opciok.Attribute("copies"));
            Assert.Contains("Kiss Anna", nyomtatvany.Szoveg);
            Assert.Equal(Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva, BelfoldiKuldemenyTests.NyitottLista().Kuldemenyek.Single(k => k.Id == kuldemeny.Id).CimiratStatusz);
        }

        /// <summary>PrintWorker when the spooler can't take the job (its folder is a file here): Nyomtatas throws, so the labels aren't marked printed.</summary>
        [Fact]
        public void C6_CimiratNyomtatas_SpoolerHibaAHivohozJut()
        {
            BelfoldiJegyzekTests.KuldemenyRogzites(BelfoldiJegyzekTests.JegyzekNyitas(false), BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 3000);
            var manager = new CimiratManager(new QrKodManager(null)) { Kuldemenyek = BelfoldiKuldemenyTests.NyitottLista().Kuldemenyek.ToList() };
            string spool = Path.Combine(Path.GetTempPath(), "BelleTorSpool");
            Directory.CreateDirectory(spool);
            Directory.Move(spool, spool + ".teszt");
            try
            {
                File.WriteAllText(spool, "");
                Assert.Throws<ApplicationException>(() => manager.Nyomtatas(Nyomtato(1), CimiratManager.NyomtatandoCimiratTipus.Normal));
            }
            finally
            {
                File.Delete(spool);
                Directory.Move(spool + ".teszt", spool);
            }
        }

        /// <summary>CimiratManager.EmailKuldes' labels with PDF creation off (the default): an online parcel's label is saved in a named file to attach.</summary>
        [Fact]
        public void C11_NetCsomagCimirataFajlbaKerulAzEmailhez()
        {
            var bm = new BeallitasokManager();
            var beallitas = bm.GetCimiratNyomtatasBeallitas();
            Assert.False(beallitas.bPDFFajlKeszitese);
            beallitas.sCimiratMentesiUtvonal = Path.Combine(_ceg.Mappa, "kepek");
            bm.SaveCimiratNyomtatasBeallitas(beallitas);
            BelfoldiJegyzekTests.KuldemenyRogzites(BelfoldiJegyzekTests.JegyzekNyitas(true), BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 3000);
            var kuldemeny = BelfoldiKuldemenyTests.NyitottLista(true).Kuldemenyek.Single();
            kuldemeny.Tipus = "A_176_NET";

            var manager = new UzletiCsomagInverzCimiratManager(0, 0, 0, 0, null) { QrKodGenerator = new QrKodManager(null) };
            manager.AddKuldemeny(kuldemeny);
            manager.Mentes();

            string fajl = manager.GetPdfDokumentumByKuldemeny(kuldemeny).FileName;
            Assert.EndsWith("net_csomag_cimairatok.pdf", fajl);
            Assert.Contains("Kiss Anna", PdfSzoveg(fajl.Replace('\\', Path.DirectorySeparatorChar)));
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
            var manager = new TertivevenyManager(new QrKodManager(null)) { Landscape = !beallitas.IsAllo };
            foreach (var k in tertivevenyesek)
                manager.AddKuldemeny(k, beallitas.XEltolas, beallitas.YEltolas);
            var nyomtatvany = Nyomtatvanyok(() => manager.Nyomtatas(Nyomtato(1)), 1).Single();
            foreach (var k in tertivevenyesek)
                k.TertivevenyStatusz = Kuldemeny.TertivevenyNyomtatasiStatus.Nyomtatva;
            tertivevenyesek[0].Feladojegyzek.Save();

            Assert.Equal("1", (string)nyomtatvany.Opciok.Attribute("pages"));
            Assert.Contains("Kiss Anna", nyomtatvany.Szoveg);
            Assert.Equal(Kuldemeny.TertivevenyNyomtatasiStatus.Nyomtatva, BelfoldiKuldemenyTests.NyitottLista().Kuldemenyek.Single(k => k.CimzettNev == "Kiss Anna").TertivevenyStatusz);
        }
        [Fact]
        public void C8_JegyzekLezarasaEsNyomtatvanyaiPdfben()
        {
            // JegyzekLezarasPDFExecute
            var jegyzek = LezartJegyzek();
            string Fajl(string nev) => string.Format("{0}\\{1}\\{2}_{3}.pdf", _ceg.Mappa, DateTime.Now.ToString("yyyyMMdd_HHmmss"), nev, jegyzek.Id);
            string osszesito = Fajl("Összesítő"), lista = Fajl("Jegyzék");
            Urlap<JegyzekOsszesitoNyomtatvanyManager>(jegyzek).MentesEgyPdfbe(osszesito);
            Urlap<JegyzekNyomtatvanyManager>(jegyzek).MentesEgyPdfbe(lista);
            (osszesito, lista) = (osszesito.Replace('\\', Path.DirectorySeparatorChar), lista.Replace('\\', Path.DirectorySeparatorChar));

            var lezart = FeladojegyzekManager.Instance.GetLezartJegyzekek().Single(j => j.Id == jegyzek.Id);
            Assert.Equal(FeladojegyzekAllapot.Lezart, lezart.Allapot);
            Assert.NotNull(lezart.Zaras);
            Assert.Null(FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(false));
            string osszesitoSzoveg = PdfSzoveg(osszesito);
            Assert.Contains("Feladó Kft", osszesitoSzoveg);
            Assert.Contains("4300", osszesitoSzoveg); // 2800 + 1500
            string listaSzoveg = PdfSzoveg(lista);
            Assert.Contains("Kiss Anna", listaSzoveg);
            Assert.Contains("Nagy Béla", listaSzoveg);
        }

        /// <summary>
        /// JegyzekLezarasExecute with automatic printing of the three forms on (the print settings screen saved it): each
        /// form goes to the printer with its CIBEALL_*_PELDANY copies, the pallet list only with Nagy Béla (K_EKE).
        /// Needs cupsd with the printer "Teszt" (.ci/run).
        /// </summary>
        [Fact]
        public void C8_JegyzekLezarasaEsNyomtatvanyaiNyomtaton()
        {
            var bm = new BeallitasokManager();
            var beallitas = bm.GetCimiratNyomtatasBeallitas();
            beallitas.bAutomatikusNyomtatasOsszesito = beallitas.bAutomatikusNyomtatasFeladojegyzek = beallitas.bAutomatikusNyomtatasRaklapos = true;
            (beallitas.iFeladasOsszesitoPeldany, beallitas.iFeladojegyzekPeldany, beallitas.iRaklaposPeldany) = (1, 3, 2);
            bm.SaveCimiratNyomtatasBeallitas(beallitas);
            var jegyzek = LezartJegyzek("K_EKE");

            // App.AutomatikusNyomtatas*Peldany: the stored copy count when automatic printing is on.
            beallitas = new BeallitasokManager().GetCimiratNyomtatasBeallitas();
            var nyomtatvanyok = Nyomtatvanyok(() =>
            {
                Nyomtat(Urlap<JegyzekOsszesitoNyomtatvanyManager>(jegyzek), 1, beallitas.bAutomatikusNyomtatasOsszesito ? beallitas.iFeladasOsszesitoPeldany : 0);
                Nyomtat(Urlap<JegyzekNyomtatvanyManager>(jegyzek), 2, beallitas.bAutomatikusNyomtatasFeladojegyzek ? beallitas.iFeladojegyzekPeldany : 0);
                Nyomtat(Urlap<RaklaposJegyzekNyomtatvanyManager>(jegyzek, Raklapos), 1, beallitas.bAutomatikusNyomtatasRaklapos ? beallitas.iRaklaposPeldany : 0);
            }, 3);

            string Szoveg(int peldany) => nyomtatvanyok.Single(n => (int)n.Opciok.Attribute("copies") == peldany).Szoveg;
            Assert.Contains("4600", Szoveg(1)); // 2800 + 1500 + 20 % K_EKE
            Assert.Contains("Kiss Anna", Szoveg(3));
            Assert.Contains("Nagy Béla", Szoveg(3));
            Assert.Contains("Nagy Béla", Szoveg(2));
            Assert.DoesNotContain("Kiss Anna", Szoveg(2));
            Assert.Equal(FeladojegyzekAllapot.Lezart, FeladojegyzekManager.Instance.GetLezartJegyzekek().Single(j => j.Id == jegyzek.Id).Allapot);
        }
    }
}
