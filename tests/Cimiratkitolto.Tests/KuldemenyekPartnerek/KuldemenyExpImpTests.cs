/*
 * Exports and re-imports domestic shipments through the same steps the export/import screen and
 * the import view model run. Export builds a DataTable whose columns follow OszlopLista, fills one
 * row per shipment and writes it with the writer chosen by the file extension. FejlecEllenorzes
 * checks the header, Betoltes loads the file back into a DataTable, and Feldolgozas runs the row
 * checks. The tests chain these helpers: export or hand-write a file, check the header, load it,
 * process the rows, and where no row is rejected call Lezar. They then reread the list from
 * storage. The saved file names and the default settings come from ImpSzerkezet and
 * BeallitasokManager, so the tests share them.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Threading;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using Cimiratkitolto.Gui;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Tests.Logic;
using Xunit;
using static Cimiratkitolto.Logic.ImportHelper;
using static Cimiratkitolto.Logic.ImpSzerkezet;

namespace Cimiratkitolto.Tests.KuldemenyekPartnerek
{
    /// <summary>
    /// C12/C13 domestic: export as ucKuldemenyExpImp (export mode) runs it, import as ucKuldemenyExpImp
    /// (header check, load) and ucKuldemenyImportViewModel (row check, then Lezar when no row is faulty) run it.
    /// </summary>
    [Collection("Logic")]
    public class KuldemenyExpImpTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test works in its own TesztCeg, which
        /// Dispose releases.
        /// </summary>
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        /// <summary>ucKuldemenyExpImp's column order: the saved one when it is complete, else GetKuldemenyOszlopok.</summary>
        private static IList<OszlopHelper> OszlopLista(ImpSzerkezet szerkezet)
            => szerkezet.OszlopSorrend.Count == GlobalStatic.GetKuldemenyOszlopok().Count ? szerkezet.OszlopSorrend : GlobalStatic.GetKuldemenyOszlopok();

        /// <summary>ucKuldemenyExpImp.ImportExportVegrehajtasa in export mode: file name saved, KuldemenyAdatok, KuldemenyMentes.</summary>
        internal static Exception Export(IList<Kuldemeny> kuldemenyek, string fajl)
        {
            var szerkezet = new ImpSzerkezet(ImportTipus.Kuldemeny, GlobalStatic.GetKuldemenyOszlopokSzerkezet(), false);
            var oszlopLista = OszlopLista(szerkezet);
            // The export file name is stored in the import structure, as the screen stores it
            // before it writes.
            szerkezet.KuldemenyExpFileNevMent(fajl);
            var dt = new DataTable("export");
            foreach (var o in oszlopLista)
                dt.Columns.Add(o.OszlopAzon);
            int sorszam = 0;
            foreach (var k in kuldemenyek)
            {
                var sor = dt.NewRow();
                // The pre-increment numbers the rows from 1, so with one shipment the row is
                // numbered 1.
                k.FillExportDataRow(ref sor, ++sorszam);
                dt.Rows.Add(sor);
            }
            // ToDictionary throws if two columns share an OszlopAzon.
            var oszlopok = oszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
            var exp = new KuldemenyExp(Lokalizacio.Instance.GetUIString("DOCWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"));
            Exception hiba = null;
            // The extension is upper-cased, so ".xlsx" and ".XLSX" match alike. An unknown
            // extension writes nothing, and hiba stays null.
            switch (Path.GetExtension(fajl).ToUpper())
            {
                case ".XML": hiba = exp.MentesXML(dt, fajl, oszlopok); break;
                case ".CSV": hiba = exp.MentesCSV(dt, fajl, oszlopok); break;
                case ".XLS": hiba = exp.MentesXLS(dt, fajl, oszlopok); break;
                case ".XLSX": hiba = exp.MentesXLSX(dt, fajl, oszlopok); break;
            }
            // Felszabadit runs whether or not the save failed. The error comes back as a value,
            // not as a thrown exception.
            exp.Felszabadit();
            return hiba;
        }

        /// <summary>ucKuldemenyExpImp.FejlecEllenorzese.</summary>
        internal static bool FejlecEllenorzes(string fajl)
        {
            var importHelper = new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), true);
            switch (Path.GetExtension(fajl).ToUpper())
            {
                case ".CSV": return importHelper.HeaderCheckfromCSV(fajl, ImportTetelekTipusa.Kuldemeny);
                case ".XLS": return importHelper.HeaderCheckfromXLS(fajl, ImportTetelekTipusa.Kuldemeny);
                case ".XLSX": return importHelper.HeaderCheckfromXLSX(fajl, ImportTetelekTipusa.Kuldemeny);
                // XML and any other extension skip the header check and pass.
                default: return true;
            }
        }

        /// <summary>ucKuldemenyExpImp.KuldemenyBetoltes (after KuldemenyImpFileNevMent).</summary>
        internal static Exception Betoltes(string fajl, out DataTable adatok)
        {
            var szerkezet = new ImpSzerkezet(ImportTipus.Kuldemeny, GlobalStatic.GetKuldemenyOszlopokSzerkezet(), false);
            // The import file name is saved before loading; the first test later reads it back
            // through a fresh ImpSzerkezet.
            szerkezet.KuldemenyImpFileNevMent(fajl);
            var oszlopok = OszlopLista(szerkezet).ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
            var importHelper = new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), true);
            switch (Path.GetExtension(fajl).ToUpper())
            {
                // XML maps its columns from GetKuldemenyImportOszlopok rather than from the saved
                // column order the other formats use.
                case ".XML": return importHelper.LoadfromXML(fajl, GlobalStatic.GetKuldemenyImportOszlopok().ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus), out adatok, ImportTetelekTipusa.Kuldemeny);
                case ".CSV": return importHelper.LoadfromCSV(fajl, oszlopok, out adatok, ImportTetelekTipusa.Kuldemeny);
                case ".XLS": return importHelper.LoadfromXLS(fajl, oszlopok, out adatok, ImportTetelekTipusa.Kuldemeny);
                // The default branch covers XLSX and any other extension.
                default: return importHelper.LoadfromXLSX(fajl, oszlopok, out adatok, ImportTetelekTipusa.Kuldemeny);
            }
        }

        /// <summary>ucKuldemenyImportViewModel: constructor and Feldolgozas (the rows checked and put on the list).</summary>
        internal static KuldemenyImport Feldolgozas(DataTable adatok, Feladojegyzek jegyzek)
        {
            // The import gets the test thread's dispatcher and the current default settings.
            var import = new KuldemenyImport(adatok, GlobalStatic.GetKuldemenyOszlopokSzerkezet(), jegyzek, Dispatcher.CurrentDispatcher, new BeallitasokManager().GetAlapbeallitasok());
            // This copies the partner-check strings, then adds the import keys. Add throws if a
            // key is already in the copy.
            var hibastringek = new Dictionary<string, string>(Gui.PartnerEllenorzes.Hibastringek());
            foreach (var kulcs in new[] { "HIBASCIMADAT", "CIMAUTOBONTOTT", "KULONSZOLGAUTOTOROLT", "HIBASPARTNERADAT", "IMPFELDHIBA", "IMPSZERKHIANY", "IMPCSAKEGESZLEHET", "ERROR", "HIBASFIXNAP", "HIBASHULLADEKKOD" })
                hibastringek.Add(kulcs, Lokalizacio.Instance.GetUIString(kulcs));
            // The question is answered without a dialog by setting SzuksegeseIdogarancia to false.
            // The delegate is passed by ref.
            KuldemenyImport.KerdesFelteveseDelegate kerdes = () => import.SzuksegeseIdogarancia = false;
            // A null result means only that processing ran. Each row can still be rejected, and
            // callers check that on each row.
            Assert.Null(import.KuldemenyAdatokFeldolgozasa(hibastringek, ref kerdes, AddressParser.getInstance()));
            return import;
        }

        [Theory]
        [InlineData("csv")]
        [InlineData("xml")]
        [InlineData("xls")]
        [InlineData("xlsx")]
        public void C12_C13_BelfoldiKuldemenyExportEsVisszaImport(string kiterjesztes)
        {
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kovács Éva", "1011", "Budapest", "Fő", "utca", "2"), 3000, "K_TER");
            var fajl = Path.Combine(_ceg.Mappa, "kuldemenyek." + kiterjesztes);

            // The shipments are read from storage through a fresh Feladojegyzek, not taken from
            // the in-memory list.
            Assert.Null(Export(new Feladojegyzek(jegyzek.Id).Kuldemenyek.ToList(), fajl));
            Assert.True(FejlecEllenorzes(fajl));
            Assert.Null(Betoltes(fajl, out var adatok));
            var sor = adatok.Rows.Cast<DataRow>().Single();
            // Every loaded value is read as text, so the weight is compared as "3000".
            Assert.Equal(("Kovács Éva", "1011", "3000"), (sor["nev"].ToString(), sor["iranyitoszam"].ToString(), sor["tomeg"].ToString()));

            var import = Feldolgozas(adatok, jegyzek);
            var importalt = import.GetImportKuldemenyek().Single();
            // The status "FALSE" marks a rejected row, and the row's error message becomes the
            // assertion message.
            Assert.True(importalt.ImportStatusz != "FALSE", importalt.ImportHibauzenet);
            Assert.Null(import.Lezar());

            var kuldemenyek = new Feladojegyzek(jegyzek.Id).Kuldemenyek.OrderBy(k => k.Ragszam).ToList();
            // The list now holds the recorded shipment and the imported copy, numbered 1000 and
            // 1001 in ragszám order.
            Assert.Equal(new[] { 1000, 1001 }, kuldemenyek.Select(k => k.Ragszam));
            // The imported copy, the second by ragszám, must keep the recipient, postal code and
            // weight, and must get the charge 2800.
            Assert.Equal(("Kovács Éva", "1011", 3000m, 2800m), (kuldemenyek[1].CimzettNev, kuldemenyek[1].CimzettIranyitoszam, kuldemenyek[1].Tomeg, kuldemenyek[1].FizDij));
            Assert.Contains("K_TER", kuldemenyek[1].Kulonszolgaltatasok);
            // The fresh ImpSzerkezet returns the path Betoltes saved, so the name was stored
            // beyond the object that saved it.
            Assert.Equal(fajl, new ImpSzerkezet(ImportTipus.Kuldemeny, GlobalStatic.GetKuldemenyOszlopokSzerkezet(), false).MentettIMPFileName);
        }
        /// <summary>The sample files shipped in the program's import folder (Súgó, MintafajlokCommand) pass the header check and the
        /// load, and each gives an accepted shipment on the list.</summary>
        [Fact]
        public void C13_MintafajlokImportalhatok()
        {
            var mappa = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            // This climbs from the test binaries' folder until it reaches the folder that contains
            // the GUI project.
            while (!Directory.Exists(Path.Combine(mappa.FullName, "Cimiratkitolto.Gui")))
                mappa = mappa.Parent;
            var fajlok = Directory.GetFiles(Path.Combine(mappa.FullName, "Cimiratkitolto.Gui", "import"));
            // Exactly four sample files must be there, one for each extension. The ordering makes
            // the comparison independent of directory order.
            Assert.Equal(new[] { ".CSV", ".XLS", ".XLSX", ".XML" }, fajlok.Select(f => Path.GetExtension(f).ToUpper()).OrderBy(x => x));
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            // All samples import into one shared list, so each Lezar adds to the same list.
            foreach (var fajl in fajlok)
            {
                Assert.True(FejlecEllenorzes(fajl), fajl);
                Assert.Null(Betoltes(fajl, out var adatok));
                var import = Feldolgozas(adatok, jegyzek);
                var importalt = import.GetImportKuldemenyek().Single();
                Assert.True(importalt.ImportStatusz != "FALSE", fajl + ": " + importalt.ImportHibauzenet);
                Assert.Null(import.Lezar());
            }
            // Each sample adds one shipment with the same recipient name, so the count equals the
            // number of files.
            Assert.Equal(fajlok.Length, new Feladojegyzek(jegyzek.Id).Kuldemenyek.Count(k => k.CimzettNev == "Kiss Anna"));
        }

        [Fact]
        public void C13_Fejlec_TomegNelkulNemFejlecKotelezoOszlopHianyaHiba()
        {
            var fajl = Path.Combine(_ceg.Mappa, "rossz.csv");
            // This header has no weight column, and the header check rejects it.
            File.WriteAllText(fajl, "\"nev\";\"iranyitoszam\"\n\"Kiss Anna\";\"1011\"\n");
            Assert.False(FejlecEllenorzes(fajl));

            // This file is only loaded, not header-checked. Without a postal code column, the load
            // returns an IOException and leaves adatok null.
            File.WriteAllText(fajl, "\"nev\";\"telepules\"\n\"Kiss Anna\";\"Budapest\"\n");
            var hiba = Betoltes(fajl, out var adatok);
            Assert.IsType<IOException>(hiba);
            Assert.Null(adatok);
        }

        [Fact]
        public void C13_HibasSorok_CimEsHianyzoCserecsomagASorszamaval()
        {
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            var fajl = Path.Combine(_ceg.Mappa, "import.csv");
            // Row 1 is valid. Row 2 has a postal code and town pair the address check rejects. Row
            // 3 asks for service CSE and is expected to be rejected for a missing exchange parcel.
            File.WriteAllText(fajl, string.Join("\n",
                "\"sorszam\";\"nev\";\"iranyitoszam\";\"telepules\";\"tomeg\";\"szolgaltatasok\";\"cimzett_kozterulet_nev\";\"cimzett_kozterulet_jelleg\";\"cimzett_kozterulet_hsz\";\"kezbesito_hely\"",
                "\"1\";\"Kiss Anna\";\"1011\";\"Budapest\";\"500\";\"\";\"Fő\";\"utca\";\"2\";\"HA\"",
                "\"2\";\"Nagy Béla\";\"9999\";\"Sehol\";\"500\";\"\";\"Fő\";\"utca\";\"3\";\"HA\"",
                "\"3\";\"Tóth Ede\";\"1011\";\"Budapest\";\"500\";\"CSE\";\"Fő\";\"utca\";\"4\";\"HA\"") + "\n");
            Assert.True(FejlecEllenorzes(fajl));
            Assert.Null(Betoltes(fajl, out var adatok));

            var import = Feldolgozas(adatok, jegyzek);

            var sorok = import.GetImportKuldemenyek().OrderBy(k => k.Sorszam).ToList();
            // An accepted row may have the status "AUTO" as well as "OK", so both count as
            // accepted.
            Assert.Equal(new[] { "OK", "FALSE", "FALSE" }, sorok.Select(k => k.ImportStatusz == "AUTO" ? "OK" : k.ImportStatusz));
            // ImportHibauzenet holds the error key, not localized text, and Sorszam carries the
            // file's own row number.
            Assert.Equal((2, "HIBASCIMADAT"), (sorok[1].Sorszam, sorok[1].ImportHibauzenet));
            Assert.Equal((3, "HIANYZOCSERECSOMAG"), (sorok[2].Sorszam, sorok[2].ImportHibauzenet));
            Assert.True(sorok[2].CsereCsomagHianyImportSoran);
        }

        /// <summary>An XLSX whose header row has a blank cell inside the used range loads; the nameless column gets a default name.</summary>
        [Fact]
        public void C13_XlsxFejlecUresCellaval()
        {
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kovács Éva", "1011", "Budapest", "Fő", "utca", "2"), 3000, "K_TER");
            var fajl = Path.Combine(_ceg.Mappa, "kuldemenyek.xlsx");
            Assert.Null(Export(new Feladojegyzek(jegyzek.Id).Kuldemenyek.ToList(), fajl));
            using (var xlsx = SpreadsheetDocument.Open(fajl, true))
                xlsx.WorkbookPart.WorksheetParts.Single().Worksheet.Descendants<Cell>().First(c => c.InnerText == "alapdij").InlineString = new InlineString(new Text(""));

            Assert.True(FejlecEllenorzes(fajl));
            Assert.Null(Betoltes(fajl, out var adatok));
            Assert.Equal("Kovács Éva", adatok.Rows.Cast<DataRow>().Single()["nev"].ToString());
        }

        /// <summary>
        /// With the import default services on (the first list call then only tests the row), a valid row goes onto the
        /// list with the default service marked "1".
        /// </summary>
        [Fact]
        public void C13_AlapertelmezettKulonszolgaltatasokkal()
        {
            var alapbeallitasok = new BeallitasokManager().GetAlapbeallitasok();
            // The old values are kept so the finally block can restore them whether the test
            // passes or fails.
            var (import0, kulonszolgaltatasok) = (alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport, alapbeallitasok.Kulonszolgaltatasok);
            alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport = true;
            // The entry turns K_TER on for import defaults with the flag "1".
            alapbeallitasok.Kulonszolgaltatasok = new List<string> { "K_TER;1" };
            try
            {
                var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
                var fajl = Path.Combine(_ceg.Mappa, "import.csv");
                File.WriteAllText(fajl, "\"nev\";\"iranyitoszam\";\"telepules\";\"tomeg\";\"szolgaltatasok\";\"cimzett_kozterulet_nev\";\"cimzett_kozterulet_jelleg\";\"cimzett_kozterulet_hsz\";\"kezbesito_hely\"\n"
                    + "\"Kiss Anna\";\"1011\";\"Budapest\";\"500\";\"\";\"Fő\";\"utca\";\"2\";\"HA\"\n");
                Assert.Null(Betoltes(fajl, out var adatok));

                // Feldolgozas reads the default settings itself, so it sees the changes made
                // above.
                var import = Feldolgozas(adatok, jegyzek);
                Assert.NotEqual("FALSE", import.GetImportKuldemenyek().Single().ImportStatusz);
                Assert.Null(import.Lezar());
                // The stored shipment must carry K_TER even though the file's service column was
                // empty.
                Assert.Contains("K_TER", new Feladojegyzek(jegyzek.Id).Kuldemenyek.Single(k => k.CimzettNev == "Kiss Anna").Kulonszolgaltatasok);
            }
            finally
            {
                (alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport, alapbeallitasok.Kulonszolgaltatasok) = (import0, kulonszolgaltatasok);
            }
        }
    }
}
