/*
 * Exports the stored international partners in four formats and reads one of them back through the
 * import checks. Export saves the column order and file name, fills one DataTable row per
 * Cimadatok entry from the partner and its address, and passes the table to PartnerExport
 * according to the extension. The test checks the CSV's first data line, the XML's orszagkod and
 * the three spreadsheet headers, then deletes every address. It loads the XLSX, turns the data row
 * into a NemzetkoziPartnerImportItemPOCO, validates it and imports it, expecting exactly the
 * original partner back.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Cimiratkitolto.Gui;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nemzetkozi;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.NemzetkoziKuldemenyekPartnerek
{
    /// <summary>
    /// D3 international: export as ucNemzetkoziPartnerTorzsExpImpViewModel runs it (DoWork: column order and file
    /// name saved, PartnerAdatok over NemzetkoziPartnerAdatokManager.Cimadatok, PartnerMentes*), import of an XLSX as
    /// ucNemzetkoziPartnerekViewModel loads (LoadPartnerImportFile_XLSX, LoadPartnerImportDataTable), checks
    /// (PartnerImportItemPOCOEllenorzes) and saves it (ImportalandoPartnerekMentese_DoWork).
    /// </summary>
    [Collection("Logic")]
    public class NemzetkoziPartnerExpImpTests : IDisposable
    {
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        private static Exception Export(string fajl)
        {
            // The same column list drives the saved order, the DataTable columns and the
            // dictionary passed to the writer, so all three agree.
            var oszlopLista = GlobalStatic.GetNemzetkoziPartnerOszlopok(true);
            ImpSzerkezet.ExpOszlopSorrendMent(ImpSzerkezet.ImportTipus.NemzetkoziPartner, oszlopLista);
            new ImpSzerkezet(ImpSzerkezet.ImportTipus.NemzetkoziPartner, GlobalStatic.GetNemzetkoziPartnerOszlopokSzerkezet(), false).NemzetkoziPartnerExpFileNevMent(fajl);
            var dt = new DataTable("partner");
            foreach (var o in oszlopLista)
                dt.Columns.Add(o.OszlopAzon);
            int i = 0;
            foreach (var torzs in new NemzetkoziPartnerAdatokManager().Cimadatok())
            {
                var dr = dt.NewRow();
                // Rows are numbered from 1 and stored as text.
                dr["sorszam"] = (++i).ToString();
                // Every column named here must be in oszlopLista, or the DataRow indexer throws
                // ArgumentException.
                dr["nev"] = torzs.Partner.Nev; dr["szervezetnev"] = torzs.Partner.SzervezetNev; dr["orszagkod"] = torzs.OrszagKod; dr["telepules"] = torzs.Telepules;
                dr["cim"] = torzs.Cim; dr["irsz"] = torzs.Irsz; dr["telefonszam"] = torzs.Partner.Telefonszam; dr["fax"] = torzs.Partner.Fax; dr["email"] = torzs.Partner.Email;
                dr["ugyfeladat_1"] = torzs.Partner.Ugyfeladat1; dr["ugyfeladat_2"] = torzs.Partner.Ugyfeladat2; dr["partnerkod"] = torzs.Partner.PartnerKod; dr["megjegyzes"] = torzs.Megjegyzes;
                dt.Rows.Add(dr);
            }
            var oszlopok = oszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus);
            var exp = new PartnerExport(Lokalizacio.Instance.GetUIString("DOCWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"));
            // The match is case-sensitive. Any extension other than ".xml", ".csv" or ".xls",
            // upper-case forms included, goes to the XLSX writer.
            switch (Path.GetExtension(fajl))
            {
                case ".xml": return exp.PartnerMentesXML(dt, fajl, oszlopok);
                case ".csv": return exp.PartnerMentesCSV(dt, fajl, oszlopok);
                case ".xls": return exp.PartnerMentesXLS(dt, fajl, oszlopok);
                default: return exp.PartnerMentesXLSX(dt, fajl, oszlopok);
            }
        }

        private static ImportHelper Helper() => new ImportHelper(Lokalizacio.Instance.GetUIString("DOCREAD_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), false);

        [Fact]
        public void D3_NemzetkoziPartnerExportNegyFormatumbanEsXlsxVisszaImport()
        {
            NemzetkoziJegyzekTests.PartnerMentes("John Smith", "RS", "11000", "Beograd", "Knez Mihailova 1");
            // The name ends in a dot, and each format's extension is appended to it.
            var fajl = Path.Combine(_ceg.Mappa, "nemzetkozi_partnerek.");
            foreach (var kit in new[] { "csv", "xml", "xls", "xlsx" })
                Assert.Null(Export(fajl + kit));

            // Index 1 is the first line after the CSV header. Its first seven semicolon-separated
            // fields are joined again and compared as quoted values: sorszam, name, an empty
            // szervezetnev, country, town, address, postcode.
            Assert.Equal("\"1\";\"John Smith\";\"\";\"RS\";\"Beograd\";\"Knez Mihailova 1\";\"11000\"", string.Join(";", File.ReadAllLines(fajl + "csv")[1].Split(';').Take(7)));
            Assert.Equal("RS", (string)XDocument.Load(fajl + "xml").Descendants("partner").Single().Element("orszagkod"));
            Assert.True(Helper().HeaderCheckfromCSV(fajl + "csv", ImportHelper.ImportTetelekTipusa.NemzetkoziPartner));
            Assert.True(Helper().HeaderCheckfromXLS(fajl + "xls", ImportHelper.ImportTetelekTipusa.NemzetkoziPartner));
            Assert.True(Helper().HeaderCheckfromXLSX(fajl + "xlsx", ImportHelper.ImportTetelekTipusa.NemzetkoziPartner));

            // Every stored address is deleted first, so the later Assert.Single can see only the
            // imported partner.
            var manager = new NemzetkoziPartnerAdatokManager(true);
            manager.DeleteCimekEntities(manager.Cimadatok(true).ToList());
            // No column map is given. The filter below skips any row whose nev cell holds the
            // header text "nev" and expects exactly one other row.
            Helper().LoadfromXLSX(fajl + "xlsx", null, out var adatok, ImportHelper.ImportTetelekTipusa.NemzetkoziPartner);
            var sor = adatok.Rows.Cast<DataRow>().Single(r => r["nev"].ToString() != "nev");
            // KezbesitesiMod is not read from the file, so it is set to "HA" directly.
            var tetel = new NemzetkoziPartnerImportItemPOCO { Sorszam = 1, PartnerNev = sor["nev"].ToString(), SzervezetNev = sor["szervezetnev"].ToString(), OrszagKod = sor["orszagkod"].ToString(),
                Telepules = sor["telepules"].ToString(), Cim = sor["cim"].ToString(), Iranyitoszam = sor["irsz"].ToString(), Telefonszam = sor["telefonszam"].ToString(), Fax = sor["fax"].ToString(),
                Email = sor["email"].ToString(), Ugyfeladat1 = sor["ugyfeladat_1"].ToString(), Ugyfeladat2 = sor["ugyfeladat_2"].ToString(), Partnerkod = sor["partnerkod"].ToString(), Megjegyzes = sor["megjegyzes"].ToString(), KezbesitesiMod = "HA" };
            var partner = new NemzetkoziPartnerEntity(); var cim = new NemzetkoziCimekEntity();
            // AdjustPartner and AdjustCimadat fill fresh entities, so both validations judge only
            // the values from the loaded row.
            tetel.AdjustPartner(partner); tetel.AdjustCimadat(cim);
            Assert.True(NemzetkoziPartnerEllenorzes.ErvenyesPartnerAdat(partner, NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerImportalas));
            Assert.True(NemzetkoziPartnerEllenorzes.ErvenyesCimadat(cim, NemzetkoziPartnerEllenorzes.CimadatTipus.NemMeghatarozott));
            // The import gets the same single item that passed both checks.
            manager.ImportPartnerekEsCimek(new[] { tetel }.ToList());

            // A new manager reads the stored state, so the check sees what the import saved.
            var importalt = Assert.Single(new NemzetkoziPartnerAdatokManager().Cimadatok(true));
            Assert.Equal(("John Smith", "RS", "11000", "Beograd", "Knez Mihailova 1"), (importalt.Partner.Nev, importalt.OrszagKod, importalt.Irsz, importalt.Telepules, importalt.Cim));
        }
    }
}
