/*
 * Runs shipment search, archiving and the reprint of closed lists over a test company. Each test
 * starts with one open domestic list holding two shipments to different streets. The constructor
 * clears BeallitasokManager's cached base settings by reflection, so the archive path is read for
 * this company, and it removes any archive file there; Dispose removes that file again. Searches
 * pass a condition to KuldemenyManager.GetKuldemenyek, either from the simple panel or built with
 * ExpressionBuilder, and return the recipient names sorted. Archiving a closed list moves its
 * shipments into the archive file, where the search still finds them; an open list stays in the
 * local database.
 */
using System;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using Cimiratkitolto.Gui.ViewModel.Kereses;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nyomtatvanyok;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.BelepesBeallitasokKereses
{
    /// <summary>
    /// E1 (KeresesViewModel.Kereses with the simple and the detailed panel's condition), E2 (LezartFeladoJegyzekListaViewModel:
    /// the closed lists, their shipments, the forms to PDF) and G7 (ucArchivalasViewModel.Archivalas).
    /// </summary>
    [Collection("Logic")]
    public class KeresesArchivalasTests : IDisposable
    {
        private readonly TesztCeg _ceg = new TesztCeg();
        private readonly string _archiv;
        private readonly Feladojegyzek _jegyzek;

        public KeresesArchivalasTests()
        {
            // The base settings are kept in a static field. Setting it to null makes
            // GetAlapbeallitasok read them again for the current test company instead of reusing
            // another test's values.
            typeof(BeallitasokManager).GetField("_alapbeallitasok", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
            // The archive file sits in the settings' archive folder and is named from the test
            // company's identifier; this is the file that archiving writes to.
            _archiv = $@"{new BeallitasokManager().GetAlapbeallitasok().ArchivMappa}\arch_12345678.dat";
            if (File.Exists(_archiv)) File.Delete(_archiv);
            // The two shipments differ in name and street, so each search condition below can
            // select exactly one of them.
            _jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(_jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 3000);
            BelfoldiJegyzekTests.KuldemenyRogzites(_jegyzek, BelfoldiJegyzekTests.PartnerMentes("Nagy Béla", "1011", "Budapest", "Kossuth", "tér", "5"), 800);
        }

        public void Dispose()
        {
            if (File.Exists(_archiv)) File.Delete(_archiv);
            _ceg.Dispose();
        }

        /// <summary>KeresesPanelEgyszeruViewModel.GetFeltetel for the typed text.</summary>
        private static Expression<Func<Kuldemeny, bool>> Egyszeru(string szoveg) => new KeresesPanelEgyszeruViewModel { KeresendoSzoveg = szoveg }.GetFeltetel();

        /// <summary>KeresesViewModel.Kereses over the default range (two weeks back to the end of today).</summary>
        private static string[] Kereses(Expression<Func<Kuldemeny, bool>> feltetel) =>
            new KuldemenyManager().GetKuldemenyek(DateTime.Now.Date.AddDays(-14), DateTime.Now.Date.AddDays(0.999), feltetel).Select(k => k.CimzettNev).OrderBy(n => n).ToArray();

        [Fact]
        public void E1_KuldemenyKereses_EgyszeruEsOsszetett()
        {
            // The simple search ignores case: lowercase text matches a capitalised name, and an
            // empty text matches both shipments.
            Assert.Equal(new[] { "Kiss Anna" }, Kereses(Egyszeru("kiss")));
            Assert.Equal(new[] { "Kiss Anna", "Nagy Béla" }, Kereses(Egyszeru("")));
            // A shipment's tracking number, taken from a freshly loaded list, finds only that
            // shipment.
            var ragszam = new Feladojegyzek(_jegyzek.Id).Kuldemenyek.Single(k => k.CimzettNev == "Nagy Béla").Azonosito;
            Assert.Equal(new[] { "Nagy Béla" }, Kereses(Egyszeru(ragszam)));

            // KeresesPanelOsszetettViewModel.GetFeltetel: each filled field narrows (Nev "a", KozteruletNev "kossuth").
            var expr = new ExpressionBuilder<Kuldemeny>(true);
            // Each And narrows the condition. Both names contain A, and only one shipment is on
            // the Kossuth street, so one name remains.
            expr.And(k => k.CimzettNev != null && k.CimzettNev.ToUpper().Contains("A"));
            expr.And(k => k.CimzettKozteruletNev != null && k.CimzettKozteruletNev.ToUpper().Contains("KOSSUTH"));
            Assert.Equal(new[] { "Nagy Béla" }, Kereses(expr.GetExpression()));
        }

        /// <summary>The text is found in the address, the customer data and the remark whatever its case.</summary>
        [Fact]
        public void E1_EgyszeruKereses_KisbetusMezokben()
        {
            // The edits go through a freshly loaded list and its Save, so the search reads them
            // from the database.
            var lista = new Feladojegyzek(_jegyzek.Id);
            lista.Kuldemenyek.Single(k => k.CimzettNev == "Kiss Anna").UgyfelAdat1 = "emelet 2";
            lista.Kuldemenyek.Single(k => k.CimzettNev == "Nagy Béla").Megjegyzes = "Emelet";
            lista.Save();
            // The lowercase text matches a customer-data field in one shipment and a capitalised
            // remark in the other.
            Assert.Equal(new[] { "Kiss Anna", "Nagy Béla" }, Kereses(Egyszeru("emelet")));
        }

        [Fact]
        public void E1_KuldemenyKereses_IdoszakonKivulNincsTalalat()
        {
            // The range ends fourteen days before today, before both shipments were recorded, so
            // nothing is found.
            Assert.Empty(new KuldemenyManager().GetKuldemenyek(DateTime.Now.Date.AddDays(-30), DateTime.Now.Date.AddDays(-14), Egyszeru("")));
        }

        /// <summary>
        /// Returns the exception that archiving reports, or null when it succeeds; the third
        /// argument passes a moment one minute from now.
        /// </summary>
        private static Exception Archivalas() =>
            new Archivalas("ARCHWRITE_ERROR", "ERROR", DateTime.Now.AddMinutes(1)).ArchivalasInditasa();

        [Fact]
        public void G7_LezartJegyzekArchivalasa_AzArchivumbaKerulEsOttIsKereshato()
        {
            // Only a closed list is archived, so the list is closed first. The open case is in
            // G7_NyitottJegyzekNemArchivalodik.
            _jegyzek.Lezar();

            Assert.Null(Archivalas());

            Assert.True(File.Exists(_archiv));
            // The manager's unit of work is reloaded, so the closed lists are read again after
            // archiving removed them.
            FeladojegyzekManager.Instance.ReloadUow();
            Assert.Empty(FeladojegyzekManager.Instance.GetLezartJegyzekek());
            // Both shipments have left the local database and are in the archive file.
            Assert.Equal(0L, TesztCeg.Sql(_ceg.Lokalis, "SELECT COUNT(*) FROM kuldemenyek"));
            Assert.Equal(2L, TesztCeg.Sql(_archiv, "SELECT COUNT(*) FROM kuldemenyek"));
            // E1 searches the archive too.
            Assert.Equal(new[] { "Kiss Anna", "Nagy Béla" }, Kereses(Egyszeru("")));
            // With nothing left to archive, KellArchivalni reports false.
            Assert.False(new Archivalas("", "").KellArchivalni());
        }

        [Fact]
        public void G7_NyitottJegyzekNemArchivalodik()
        {
            // Archiving with only an open list still succeeds: the shipments stay local and the
            // archive file holds an empty shipments table.
            Assert.Null(Archivalas());
            Assert.Equal(2L, TesztCeg.Sql(_ceg.Lokalis, "SELECT COUNT(*) FROM kuldemenyek"));
            Assert.Equal(0L, TesztCeg.Sql(_archiv, "SELECT COUNT(*) FROM kuldemenyek"));
        }

        /// <summary>Needs cupsd with the printer "Teszt" (.ci/run) for the reprint.</summary>
        [Fact]
        public void E2_LezartJegyzekek_KuldemenyekEsNyomtatvanyokPdfbenEsNyomtaton()
        {
            _jegyzek.Lezar();
            // Reloaded so that the list just closed is returned among the closed lists.
            FeladojegyzekManager.Instance.ReloadUow();
            var kivalasztott = FeladojegyzekManager.Instance.GetLezartJegyzekek().Single();
            Assert.Equal(new[] { "Kiss Anna", "Nagy Béla" }, kivalasztott.Kuldemenyek.Select(k => k.CimzettNev).OrderBy(n => n));

            // JegyzekUtolagosNyomtatasPDF: summary and list into <folder>\<now>\….pdf.
            string Fajl(string nev) => $@"{_ceg.Mappa}\{DateTime.Now:yyyyMMdd_HHmmss}\{nev}_{kivalasztott.Id}.pdf";
            // Both PDFs go into a folder named after the current second; the backslashes are
            // replaced with the platform separator afterwards, before the files are read back.
            string osszesito = Fajl("Összesítő"), lista = Fajl("Jegyzék");
            NyomtatasTests.Urlap<JegyzekOsszesitoNyomtatvanyManager>(kivalasztott).MentesEgyPdfbe(osszesito);
            NyomtatasTests.Urlap<JegyzekNyomtatvanyManager>(kivalasztott).MentesEgyPdfbe(lista);
            (osszesito, lista) = (osszesito.Replace('\\', Path.DirectorySeparatorChar), lista.Replace('\\', Path.DirectorySeparatorChar));

            // Spaces are ignored in the check: each shipment's tracking number followed directly
            // by the recipient name must appear in the list PDF.
            string szoveg = NyomtatasTests.PdfSzoveg(lista);
            foreach (var k in kivalasztott.Kuldemenyek)
                Assert.Contains(k.Azonosito + k.CimzettNev.Replace(" ", ""), szoveg.Replace(" ", ""));
            // The total row: weight, value and fee of the shipments.
            Assert.Contains($"ÖSSZESEN{kivalasztott.Kuldemenyek.Sum(k => k.Tomeg):0}0{kivalasztott.Kuldemenyek.Sum(k => k.FizDij):0}", szoveg);
            Assert.Contains("Feladó Kft", NyomtatasTests.PdfSzoveg(osszesito));

            // JegyzekUtolagosNyomtatas, both questions answered yes: GetPrinterSettings(Feladojegyzek) with its preset copy.
            var nyomtatvanyok = NyomtatasTests.Nyomtatvanyok(() =>
            {
                // Prints the same two forms that went to PDF.
                NyomtatasTests.Nyomtat(NyomtatasTests.Urlap<JegyzekOsszesitoNyomtatvanyManager>(kivalasztott), 1, 0);
                NyomtatasTests.Nyomtat(NyomtatasTests.Urlap<JegyzekNyomtatvanyManager>(kivalasztott), 1, 0);
            }, 2);
            // Each print job must carry a copies option of 1, the preset of the list printer
            // settings.
            Assert.All(nyomtatvanyok, n => Assert.Equal("1", (string)n.Opciok.Attribute("copies")));
            // The printed forms are the PDF's.
            Assert.Equal(new[] { szoveg, NyomtatasTests.PdfSzoveg(osszesito) }.OrderBy(t => t), nyomtatvanyok.Select(n => n.Szoveg).OrderBy(t => t));
        }
    }
}

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    /// <summary>Stand-in for the GUI's search panel base (its ViewModelBase needs WPF): only what KeresesPanelEgyszeruViewModel uses.</summary>
    public abstract class KeresesPanelViewModelBase
    {
        public void OnPropertyChanged(string propertyName) { }

        /// <summary>
        /// The one member the panels must supply: the shipment condition that
        /// KuldemenyManager.GetKuldemenyek filters by.
        /// </summary>
        public abstract Expression<Func<Kuldemeny, bool>> GetFeltetel();
    }
}
