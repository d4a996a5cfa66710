/*
 * An international item makes a round trip through export and import. Export builds a DataTable
 * with a main row per item, followed by that item's customs and document rows under the same
 * index, and passes it to KuldemenyExp for the format chosen by file extension. Betoltes checks
 * the header for every format but XML, records the file name and loads the file back. Importalas
 * feeds the table into NemzetkoziKuldemenyImport as a plain or WCIK import and closes it. The
 * theory covers four formats; the WCIK fact starts from XML written by hand.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Threading;
using Cimiratkitolto.Gui;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Tests.Logic;
using Xunit;
using static Cimiratkitolto.Logic.ImportHelper;

namespace Cimiratkitolto.Tests.NemzetkoziKuldemenyekPartnerek
{
    /// <summary>
    /// C12/C13 international: export as ucNemzetkoziKuldemenyExpImp (export mode) runs it (a row per item,
    /// its customs lines and documents under the same number), import as ucNemzetkoziKuldemenyExpImp
    /// (header check, KuldemenyBetoltes, plain or WCIK) and ucNemzetkoziKuldemenyImportViewModel (Feldolgozas, Lezar) run it.
    /// </summary>
    [Collection("Logic")]
    public class NemzetkoziKuldemenyExpImpTests : IDisposable
    {
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        /// <summary>
        /// Each call builds a new helper, so Betoltes uses one helper for the header check and a
        /// fresh one for loading.
        /// </summary>
        private static ImportHelper Helper() => new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), true);

        /// <summary>The view model's OszlopListaFeltolt: the saved order when it is complete, else GetNemzetkoziKuldemenyOszlopok.</summary>
        private static Dictionary<string, string> Oszlopok()
        {
            var szerkezet = new ImpSzerkezet(ImpSzerkezet.ImportTipus.NemzetkoziKuldemeny, GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet(), false);
            // The saved order is used only when its count equals the default column list's count.
            // A saved order with a different number of columns falls back to
            // GetNemzetkoziKuldemenyOszlopok. ToDictionary throws if two entries share an
            // OszlopAzon.
            var lista = szerkezet.OszlopSorrend.Count == GlobalStatic.GetNemzetkoziKuldemenyOszlopok().Count ? szerkezet.OszlopSorrend : GlobalStatic.GetNemzetkoziKuldemenyOszlopok();
            return lista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
        }

        /// <summary>ImportExportVegrehajtasa in export mode: KuldemenyExpFileNevMent, KuldemenyAdatok, KuldemenyMentes.</summary>
        private static Exception Export(IList<NemzetkoziKuldemeny> kuldemenyek, string fajl)
        {
            // The export file name is saved before any data is built, in the same order as the
            // export step it mirrors.
            new ImpSzerkezet(ImpSzerkezet.ImportTipus.NemzetkoziKuldemeny, GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet(), false).KuldemenyExpFileNevMent(fajl);
            var oszlopok = Oszlopok();
            var dt = new DataTable("export");
            // Columns are added by name only, so every column holds strings, in the dictionary's
            // key order.
            foreach (var o in oszlopok.Keys)
                dt.Columns.Add(o);
            int sorindex = 0;
            foreach (var kuldemeny in kuldemenyek)
            {
                var dr = dt.NewRow();
                // ++sorindex numbers items from 1. The customs and document rows below reuse the
                // same sorindex without incrementing it. For example, two items with one customs
                // line each give the row indices 1, 1, 2, 2.
                kuldemeny.FillExportDataRow(ref dr, ++sorindex);
                dt.Rows.Add(dr);
                foreach (var vamadat in kuldemeny.NemzetkoziKuldemenyVamadatok)
                {
                    dr = dt.NewRow();
                    kuldemeny.FillVamadatokExportDataRow(ref dr, sorindex, vamadat);
                    dt.Rows.Add(dr);
                }
                foreach (var dokumentum in kuldemeny.NemzetkoziKuldemenyDokumentumok)
                {
                    dr = dt.NewRow();
                    kuldemeny.FillDokumentumExportDataRow(ref dr, sorindex, dokumentum);
                    dt.Rows.Add(dr);
                }
            }
            var exp = new KuldemenyExp(Lokalizacio.Instance.GetUIString("DOCWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"));
            Exception hiba = null;
            // The extension is upper-cased, so ".xlsx" and ".XLSX" both match. Any other extension
            // leaves hiba null and writes no file.
            switch (Path.GetExtension(fajl).ToUpper())
            {
                case ".XML": hiba = exp.MentesXML(dt, fajl, oszlopok); break;
                case ".CSV": hiba = exp.MentesCSV(dt, fajl, oszlopok); break;
                case ".XLS": hiba = exp.MentesXLS(dt, fajl, oszlopok); break;
                case ".XLSX": hiba = exp.MentesXLSX(dt, fajl, oszlopok); break;
            }
            // Felszabadit runs after whichever writer was chosen, and the writer's error, or null,
            // is returned afterwards.
            exp.Felszabadit();
            return hiba;
        }

        /// <summary>FejlecEllenorzese, then KuldemenyImpFileNevMent and KuldemenyBetoltes (plain import).</summary>
        private static DataTable Betoltes(string fajl)
        {
            var helper = Helper();
            // There is no XML case here, so an XML file skips the header check and goes straight
            // to loading.
            switch (Path.GetExtension(fajl).ToUpper())
            {
                case ".CSV": Assert.True(helper.HeaderCheckfromCSV(fajl, ImportTetelekTipusa.NemzetkoziKuldemeny)); break;
                case ".XLS": Assert.True(helper.HeaderCheckfromXLS(fajl, ImportTetelekTipusa.NemzetkoziKuldemeny)); break;
                case ".XLSX": Assert.True(helper.HeaderCheckfromXLSX(fajl, ImportTetelekTipusa.NemzetkoziKuldemeny)); break;
            }
            new ImpSzerkezet(ImpSzerkezet.ImportTipus.NemzetkoziKuldemeny, GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet(), false).KuldemenyImpFileNevMent(fajl);
            DataTable adatok;
            Exception hiba;
            switch (Path.GetExtension(fajl).ToUpper())
            {
                // XML loads against the import column list GetNemzetkoziKuldemenyImportOszlopok.
                // The other formats load against Oszlopok, the same map Export used. The default
                // branch covers .XLSX and any other extension.
                case ".XML": hiba = Helper().LoadfromXML(fajl, GlobalStatic.GetNemzetkoziKuldemenyImportOszlopok().ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus), out adatok, ImportTetelekTipusa.NemzetkoziKuldemeny); break;
                case ".CSV": hiba = Helper().LoadfromCSV(fajl, Oszlopok(), out adatok, ImportTetelekTipusa.NemzetkoziKuldemeny); break;
                case ".XLS": hiba = Helper().LoadfromXLS(fajl, Oszlopok(), out adatok, ImportTetelekTipusa.NemzetkoziKuldemeny); break;
                default: hiba = Helper().LoadfromXLSX(fajl, Oszlopok(), out adatok, ImportTetelekTipusa.NemzetkoziKuldemeny); break;
            }
            Assert.Null(hiba);
            return adatok;
        }

        /// <summary>ucNemzetkoziKuldemenyImportViewModel: constructor (its column list), Feldolgozas, then DoZaroWork's Lezar.</summary>
        private static NemzetkoziKuldemeny Importalas(DataTable adatok, NemzetkoziFeladojegyzek jegyzek, bool wcik)
        {
            // The WCIK flag picks the column structure here and the processing method below, so
            // the two always match.
            var szerkezet = wcik ? GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet_WCIK() : GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet();
            var import = new NemzetkoziKuldemenyImport(adatok, szerkezet, jegyzek, Dispatcher.CurrentDispatcher, new BeallitasokManager().GetAlapbeallitasok());
            // Whenever the import invokes this delegate, it sets SzuksegeseIdogarancia to false
            // instead of asking anyone.
            NemzetkoziKuldemenyImport.KerdesFelteveseDelegate kerdes = () => import.SzuksegeseIdogarancia = false;
            // Processing returns null on success. The delegate is passed by ref, as the method
            // signature requires.
            Assert.Null(wcik ? import.KuldemenyAdatokFeldolgozasa_WCIK(ref kerdes, AddressParser.getInstance()) : import.KuldemenyAdatokFeldolgozasa(ref kerdes, AddressParser.getInstance()));
            var importalt = import.GetImportKuldemenyek().Single();
            // An ImportStatusz of "FALSE" marks a rejected row, and its ImportHibauzenet becomes
            // the assertion message.
            Assert.True(importalt.ImportStatusz != "FALSE", importalt.ImportHibauzenet);
            // Lezar closes the import step and must also return null.
            Assert.Null(import.Lezar());
            return importalt;
        }

        [Theory]
        [InlineData("csv")]
        [InlineData("xml")]
        [InlineData("xls")]
        [InlineData("xlsx")]
        public void C12_C13_NemzetkoziKuldemenyExportEsVisszaImport(string kiterjesztes)
        {
            NemzetkoziJegyzekTests.KuldemenyVarazslo(NemzetkoziJegyzekTests.JegyzekNyitas(), NemzetkoziJegyzekTests.PartnerMentes("John Smith", "RS", "11000", "Beograd", "Knez Mihailova 1"), 800);
            var fajl = Path.Combine(_ceg.Mappa, "nemzetkozi." + kiterjesztes);

            Assert.Null(Export(NemzetkoziJegyzekTests.NyitottLista().Kuldemenyek.ToList(), fajl));
            var adatok = Betoltes(fajl);
            // The first loaded row must carry the exported name, country and weight. The weight
            // comes back as the text "800".
            Assert.Equal(("John Smith", "RS", "800"), (adatok.Rows[0]["nev"].ToString(), adatok.Rows[0]["orszag"].ToString(), adatok.Rows[0]["tomeg"].ToString()));

            Importalas(adatok, NemzetkoziJegyzekTests.NyitottLista(), false);

            // Importing onto the open list adds a second item instead of replacing the first.
            // Sorting by Ragszam puts the original at index 0 and the imported copy at index 1.
            var kuldemenyek = NemzetkoziJegyzekTests.NyitottLista().Kuldemenyek.OrderBy(k => k.Ragszam).ToList();
            Assert.Equal(new[] { 5000, 5001 }, kuldemenyek.Select(k => k.Ragszam));
            var uj = kuldemenyek[1].GetEntity();
            // The copy keeps the 800 weight and gets a FizDij of 9000. Its single customs line and
            // single document come from the exported rows that shared its index.
            Assert.Equal(("John Smith", "RS", 800m, 9000m), (uj.CimzettNev, uj.CimzettOrszag, uj.Suly, kuldemenyek[1].FizDij));
            Assert.Equal(("Könyv", 40m), (uj.Vamadatok.Single().AruMegnevezes, uj.Vamadatok.Single().AruErtek));
            Assert.Equal("SZ-2024/1", uj.Dokumentumok.Single().DokumentumAzonositoSzam);
        }

        [Fact]
        public void C13_WcikXmlImport()
        {
            var jegyzek = NemzetkoziJegyzekTests.JegyzekNyitas();
            var fajl = Path.Combine(_ceg.Mappa, "wcik.xml");
            // The goods fields carry the suffix 1 for the first goods line. The single Mailitem
            // must become exactly one imported item.
            File.WriteAllText(fajl, "<Mailitems><Mailitem><sorszam>1</sorszam><nev>Anna Huber</nev><orszag>RS</orszag><iranyitoszam>11000</iranyitoszam><telepules>Beograd</telepules>" +
                "<kozterulet>Knez Mihailova</kozterulet><hazszam>3</hazszam><kuldtip>CSG</kuldtip><tomeg>1200</tomeg><vam_ertek>25</vam_ertek><valutanem>EUR</valutanem><aru_tartalom>31</aru_tartalom>" +
                "<aru_nev1>Tea</aru_nev1><aru_db1>1</aru_db1><aru_ertek1>25</aru_ertek1><vam_tarifakod1>090210</vam_tarifakod1><aru_orszag1>HU</aru_orszag1><aru_mennyisegi_egyseg1>db</aru_mennyisegi_egyseg1><aru_suly1>1</aru_suly1>" +
                "<engedelyszam>SZ-7</engedelyszam><dokumentum_nev>380</dokumentum_nev></Mailitem></Mailitems>");

            // ucNemzetkoziKuldemenyExpImp.KuldemenyBetoltes with WCIKImport: LoadfromWCIKImportXML over GetNemzetkoziKuldemenyImportOszlopok_WCIK.
            Assert.Null(Helper().LoadfromWCIKImportXML(fajl, GlobalStatic.GetNemzetkoziKuldemenyImportOszlopok_WCIK().ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus), out var adatok, ImportTetelekTipusa.NemzetkoziKuldemeny));
            // The list was opened empty just before, so after the import it holds only this item.
            Importalas(adatok, jegyzek, true);

            var uj = NemzetkoziJegyzekTests.NyitottLista().Kuldemenyek.Single().GetEntity();
            Assert.Equal(("Anna Huber", "RS", 1200m, 12000m), (uj.CimzettNev, uj.CimzettOrszag, uj.Suly, uj.FizDij));
            Assert.Equal(("Tea", 25m), (uj.Vamadatok.Single().AruMegnevezes, uj.Vamadatok.Single().AruErtek));
            // dokumentum_nev 380 becomes DokumentumTipus 380, and engedelyszam "SZ-7" becomes the
            // document's DokumentumAzonositoSzam.
            Assert.Equal((380, "SZ-7"), (uj.Dokumentumok.Single().DokumentumTipus, uj.Dokumentumok.Single().DokumentumAzonositoSzam));
        }
    }
}
