/*
 * Fills a PDF form for a list of Kuldemeny items. String properties and a shipment table are
 * stored under names on one template-backed PdfItemBase, which CreateDocuments puts on one page of
 * one document whose orientation follows Landscape. Setkuldemenyek builds a numbered table with
 * ten columns and, unlike NemzetkoziJegyzekNyomtatvanyManager, adds no totals row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Cimiratkitolto.Logic.PdfTools;

namespace Cimiratkitolto.Logic.Nyomtatvanyok
{
    public class RaklaposJegyzekNyomtatvanyManager : PdfManagerBase
    {

        /// <summary>
        /// The template item created in the constructor; every property reads and writes named
        /// values on it.
        /// </summary>
        private readonly PdfItemBase item;

        public RaklaposJegyzekNyomtatvanyManager()
        {
            item = new PdfItemBase(XmlTemplates.RaklaposJegyzekNyomtatvany);

            AddItem(item);
        }

        public string Felado
        {
            // The as-cast gives null when the stored value is not a string.
            get { return item.GetProperty("Felado") as string; }
            set { item.SetProperty("Felado", value); }
        }

        public string FeladoTeljesCim
        {
            get { return item.GetProperty("FeladoTeljesCim") as string; }
            set { item.SetProperty("FeladoTeljesCim", value); }
        }

        public string MegallapodasAzonosito
        {
            get { return item.GetProperty("MegallapodasAzonosito") as string; }
            set { item.SetProperty("MegallapodasAzonosito", value); }
        }

        public string FelvevoPostahelyNev
        {
            get { return item.GetProperty("FelvevoPostahelyNev") as string; }
            set { item.SetProperty("FelvevoPostahelyNev", value); }
        }

        public string VevoKod
        {
            get { return item.GetProperty("VevoKod") as string; }
            set { item.SetProperty("VevoKod", value); }
        }

        public string FizMod
        {
            get { return item.GetProperty("FizMod") as string; }
            set { item.SetProperty("FizMod", value); }
        }

        public string Idoszak
        {
            get { return item.GetProperty("Idoszak") as string; }
            set { item.SetProperty("Idoszak", value); }
        }

        public string Datum
        {
            get { return item.GetProperty("Datum") as string; }
            set { item.SetProperty("Datum", value); }
        }

        /// <summary>
        /// Private, so callers set it only through Setkuldemenyek, which replaces it on each call.
        /// </summary>
        DataTable KuldemenyekTable
        {
            get { return item.GetProperty("KuldemenyekTable") as DataTable; }
            set { item.SetProperty("KuldemenyekTable", value); }
        }

        public bool Landscape { get; set; }

        public void Setkuldemenyek(IList<Kuldemeny> pKuldemenyek)
        {
            var table = new DataTable();
            // Ten unnamed columns addressed by index, so inserting a column shifts every index
            // below it.
            for (int i = 0; i < 10; i++)
            {
                table.Columns.Add();
            }

            int rowNumber = 0;
            foreach (var kuldemeny in pKuldemenyek)
            {
                // Numbering starts at 1 and follows the order of pKuldemenyek.
                rowNumber++;
                var newRow = table.NewRow();
                newRow[0] = rowNumber;
                // The identifier goes into the cell with a CODE128: prefix; for example,
                // identifier AB123 gives "CODE128:AB123".
                newRow[1] = "CODE128:" + kuldemeny.Azonosito;
                newRow[2] = kuldemeny.CimzettNev;
                newRow[3] = kuldemeny.CimzettIranyitoszam;
                newRow[4] = kuldemeny.CimzettTelepules;
                newRow[5] = kuldemeny.Tomeg;
                newRow[6] = kuldemeny.Ertek;
                // When IsFizDijalNoveltUv is set the cell shows FizDijjalNoveltUv; otherwise it
                // shows the plain Utanvetel value.
                newRow[7] = kuldemeny.IsFizDijalNoveltUv ? kuldemeny.FizDijjalNoveltUv : kuldemeny.Utanvetel;
                // K_BER in the services puts 0 in the fee cell instead of FizDij.
                newRow[8] = kuldemeny.Szolgaltatasok.Contains("K_BER") ? 0 : kuldemeny.FizDij;
                newRow[9] = kuldemeny.GetSzolgaltatasokDisplayStr();

                table.Rows.Add(newRow);
            }

            // An empty list gives a table with its columns but no rows.
            this.KuldemenyekTable = table;
        }

        protected override void CreateDocuments(List<PdfDocument> documents)
        {
            var doc = new PdfDocument();
            // Landscape is read here when the documents are created, so it must be set first.
            var page = new PdfPage(Landscape ? ceTe.BelleTor.PageOrientation.Landscape : ceTe.BelleTor.PageOrientation.Portrait);

            page.Elemek.Add(item);

            doc.Pages.Add(page);
            documents.Add(doc);
        }


    }
}
