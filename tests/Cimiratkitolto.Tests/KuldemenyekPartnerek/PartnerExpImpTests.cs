/*
 * Checks the domestic partner export and import round trip for one partner with one address.
 * Export rebuilds what the export command does: it saves the column order and the file name, fills
 * a table from the stored addresses, and writes the file in the format that the extension picks.
 * The test writes all four formats and checks the content and headers. It then deletes every
 * stored address, reads the XLSX back, and maps its data row into an import item. That item is
 * split, validated and imported, and it must come back as the single stored address with the
 * original values.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Cimiratkitolto.Gui;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.KuldemenyekPartnerek
{
    /// <summary>
    /// D3 domestic: export as ucPartnerTorzsExpImpViewModel runs it (column order saved, PartnerAdatok,
    /// PartnerMentes*), import of an XLSX as ucPartnerekViewModel loads, checks and saves it.
    /// </summary>
    [Collection("Logic")]
    public class PartnerExpImpTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each Fact works on its own test company,
        /// and Dispose releases it.
        /// </summary>
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        /// <summary>ExportCommand: ExpOszlopSorrendMent, PartnerExpFileNevMent, PartnerMentes over PartnerAdatok's table.</summary>
        private static Exception Export(string fajl)
        {
            // This column list drives the table's columns and the type map at the end. The CSV
            // check expects its first five entries to give sorszam, nev, telepules,
            // kezbesitesi_mod and irsz in that order.
            var oszlopLista = GlobalStatic.GetPartnerOszlopok(true);
            ImpSzerkezet.ExpOszlopSorrendMent(ImpSzerkezet.ImportTipus.Partner, oszlopLista);
            new ImpSzerkezet(ImpSzerkezet.ImportTipus.Partner, GlobalStatic.GetPartnerOszlopokSzerkezet(), false).PartnerExpFileNevMent(fajl);
            var dt = new DataTable("partner");
            foreach (var o in oszlopLista)
                dt.Columns.Add(o.OszlopAzon);
            int i = 0;
            foreach (var cim in new PartnerAdatokManager().Cimadatok(false))
            {
                var dr = dt.NewRow();
                // The running number is 1-based and stored as a string. The first row gets "1",
                // which the CSV check expects quoted as "1".
                dr["sorszam"] = (++i).ToString();
                // Indexing a DataRow by a name that is not in the column list throws
                // ArgumentException, so every name here must be an OszlopAzon.
                dr["nev"] = cim.Partner.Nev; dr["telepules"] = cim.Telepules; dr["kezbesitesi_mod"] = cim.KezbesitesiMod; dr["irsz"] = cim.Irsz;
                dr["telefonszam"] = cim.Partner.Telefonszam; dr["email"] = cim.Partner.Email; dr["ugyfeladat_1"] = cim.Partner.Ugyfeladat1; dr["ugyfeladat_2"] = cim.Partner.Ugyfeladat2;
                dr["partnerkod"] = cim.Partner.PartnerKod; dr["kozterulet_nev"] = cim.KozteruletNev; dr["kozterulet_jelleg"] = cim.Jelleg; dr["kozterulet_hsz"] = cim.Hazszam;
                dr["kezbesito_hely"] = cim.Megnevezes; dr["megjegyzes"] = cim.Megjegyzes;
                dt.Rows.Add(dr);
            }
            // ToDictionary throws on a duplicate OszlopAzon. dt.Columns.Add would already have
            // rejected that name.
            var oszlopok = oszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
            var exp = new PartnerExport(Lokalizacio.Instance.GetUIString("DOCWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"));
            // GetExtension keeps the dot. Any extension other than .xml, .csv or .xls, including
            // .xlsx, falls to the XLSX writer.
            switch (Path.GetExtension(fajl))
            {
                case ".xml": return exp.PartnerMentesXML(dt, fajl, oszlopok);
                case ".csv": return exp.PartnerMentesCSV(dt, fajl, oszlopok);
                case ".xls": return exp.PartnerMentesXLS(dt, fajl, oszlopok);
                default: return exp.PartnerMentesXLSX(dt, fajl, oszlopok);
            }
        }

        /// <summary>
        /// Each call builds a fresh ImportHelper that carries the read-error texts.
        /// </summary>
        private static ImportHelper Helper() => new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), false);

        [Fact]
        public void D3_PartnerExportNegyFormatumbanEsXlsxVisszaImport()
        {
            BelfoldiJegyzekTests.PartnerMentes("Kovács Éva", "1011", "Budapest", "Fő", "utca", "2");
            // The path ends in a dot, so appending "csv" gives partnerek.csv.
            var fajl = Path.Combine(_ceg.Mappa, "partnerek.");
            foreach (var kit in new[] { "csv", "xml", "xls", "xlsx" })
                Assert.Null(Export(fajl + kit));

            // Index 1 skips the header line. The first five quoted, semicolon-separated fields are
            // joined back for one comparison.
            Assert.Equal("\"1\";\"Kovács Éva\";\"Budapest\";\"HA\";\"1011\"", string.Join(";", File.ReadAllLines(fajl + "csv")[1].Split(';').Take(5)));
            // Single also proves that the XML holds exactly one partner element.
            Assert.Equal("Kovács Éva", (string)XDocument.Load(fajl + "xml").Descendants("partner").Single().Element("nev"));
            Assert.True(Helper().HeaderCheckfromCSV(fajl + "csv", ImportHelper.ImportTetelekTipusa.Partner));
            Assert.True(Helper().HeaderCheckfromXLS(fajl + "xls", ImportHelper.ImportTetelekTipusa.Partner));
            Assert.True(Helper().HeaderCheckfromXLSX(fajl + "xlsx", ImportHelper.ImportTetelekTipusa.Partner));

            // ImportCommand → ucPartnerekViewModel.LoadPartnerImportFile_XLSX, LoadPartnerImportDataTable, checks, PartnerImportMentes.
            var manager = new PartnerAdatokManager(true);
            // All stored addresses are cleared, so the final Assert.Single can only see the
            // imported one.
            manager.DeleteCimekEntities(manager.Cimadatok(true).ToList());
            Helper().LoadfromXLSX(fajl + "xlsx", null, out var adatok, ImportHelper.ImportTetelekTipusa.Partner);
            // This skips a row whose nev cell holds the header text, and it fails if more than one
            // data row is left.
            var sor = adatok.Rows.Cast<DataRow>().Single(r => r["nev"].ToString() != "nev");
            var tetel = new PartnerImportItemPOCO { Sorszam = 1, PartnerNev = sor["nev"].ToString(), Telepules = sor["telepules"].ToString(), KezbesitesiMod = sor["kezbesitesi_mod"].ToString(), Iranyitoszam = sor["irsz"].ToString(),
                Telefonszam = sor["telefonszam"].ToString(), Email = sor["email"].ToString(), Ugyfeladat1 = "", Ugyfeladat2 = "", Partnerkod = sor["partnerkod"].ToString(), KozteruletNev = sor["kozterulet_nev"].ToString(),
                KozteruletJelleg = sor["kozterulet_jelleg"].ToString(), Hazszam = sor["kozterulet_hsz"].ToString(), TelvoTia = sor["kezbesito_hely"].ToString(), Megjegyzes = sor["megjegyzes"].ToString() };
            // The item is split before it is mapped into entities, so the entities carry the split
            // values.
            manager.KozelebbiCimadatBontas(tetel);
            PartnerEntity partner = new PartnerEntity(); CimekEntity cim = new CimekEntity();
            tetel.AdjustPartner(partner); tetel.AdjustCimadat(cim);
            Assert.True(Gui.PartnerEllenorzes.ErvenyesPartnerAdat(partner, Cimiratkitolto.Logic.PartnerEllenorzes.EllenorzesTipus.PartnerModositas, 150) && Gui.PartnerEllenorzes.ErvenyesCimadat(cim, out _, out _));
            manager.ImportPartnerekEsCimek(new[] { tetel }.ToList());

            // The address is read through a fresh manager after the import.
            var importalt = Assert.Single(new PartnerAdatokManager().Cimadatok(true));
            Assert.Equal(("Kovács Éva", "1011", "Budapest", "Fő", "utca", "2"), (importalt.Partner.Nev, importalt.Irsz, importalt.Telepules, importalt.KozteruletNev, importalt.Jelleg, importalt.Hazszam));
        }
    }
}
