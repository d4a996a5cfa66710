/*
 * Fills a PDF form for a list of NemzetkoziKuldemeny items. Sender, period and date strings and a
 * shipment table are stored as named properties on one template-backed PdfItemBase.
 * CreateDocuments places that item on one page of one document. Setkuldemenyek turns the shipments
 * into a numbered table that ends with a totals row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Cimiratkitolto.Logic.PdfTools;

namespace Cimiratkitolto.Logic.Nyomtatvanyok
{
    public class NemzetkoziJegyzekNyomtatvanyManager : PdfManagerBase
    {

        /// <summary>
        /// Created once from the template in the constructor; every property reads and writes its
        /// named values, and the same instance is placed on the page.
        /// </summary>
        private readonly PdfItemBase item;

        public NemzetkoziJegyzekNyomtatvanyManager()
        {
            bUseUnicode = true;

            item = new PdfItemBase(XmlTemplates.NemzetkoziJegyzekNyomtatvany);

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
        /// Private, so it is filled only through Setkuldemenyek.
        /// </summary>
        DataTable KuldemenyekTable
        {
            get { return item.GetProperty("KuldemenyekTable") as DataTable; }
            set { item.SetProperty("KuldemenyekTable", value); }
        }

        public bool Landscape { get; set; }

        public void Setkuldemenyek(IList<NemzetkoziKuldemeny> pKuldemenyek)
        {
            var table = new DataTable();
            // Nine unnamed, untyped columns. Cells are addressed by index, so the index order
            // below is the layout the item receives.
            for (int i = 0; i < 9; i++)
            {
                table.Columns.Add();
            }

            int rowNumber = 0;
            foreach (var kuldemeny in pKuldemenyek)
            {
                rowNumber++;
                var newRow = table.NewRow();
                newRow[0] = rowNumber;
                newRow[1] = kuldemeny.GetTagoltAzonosito();
                newRow[2] = kuldemeny.CimzettNev;
                newRow[3] = kuldemeny.CimzettIranyitoszam;
                // Country and settlement share one cell; for example, country AT and settlement
                // Wien give "[AT] Wien".
                newRow[4] = "[" + kuldemeny.CimzettOrszag + "] " + kuldemeny.CimzettTelepules;
                newRow[5] = kuldemeny.Tomeg;
                newRow[6] = kuldemeny.Ertek;
                // Items whose services contain K_BER show 0 as the fee here and are also left out
                // of the fee total below, so the column and its total agree.
                newRow[7] = kuldemeny.Szolgaltatasok.Contains("K_BER") ? 0 : kuldemeny.FizDij;
                newRow[8] = kuldemeny.GetSzolgaltatasokDisplayStr();

                table.Rows.Add(newRow);
            }

            // Only columns 1, 5 and 7 of the totals row are filled. With masses 2 and 3 and fees
            // 100 and 50, where the second item has K_BER, the rows show fees 100 and 0 and the
            // totals are 5 and 100. An empty list still produces this row, with both sums 0.
            var osszRow = table.NewRow();
            osszRow[1] = "ÖSSZESEN";
            osszRow[5] = pKuldemenyek.Sum(x => x.Tomeg);
            osszRow[7] = pKuldemenyek.Where(k => !k.Szolgaltatasok.Contains("K_BER")).Sum(x => x.FizDij);
            table.Rows.Add(osszRow);

            // Each call replaces the whole table rather than appending to it.
            this.KuldemenyekTable = table;
        }

        protected override void CreateDocuments(List<PdfDocument> documents)
        {
            var doc = new PdfDocument();
            // Landscape is read only here, so it must be set before the documents are created.
            var page = new PdfPage(Landscape ? ceTe.BelleTor.PageOrientation.Landscape : ceTe.BelleTor.PageOrientation.Portrait);

            page.Elemek.Add(item);

            doc.Pages.Add(page);
            documents.Add(doc);
        }
    }
}
