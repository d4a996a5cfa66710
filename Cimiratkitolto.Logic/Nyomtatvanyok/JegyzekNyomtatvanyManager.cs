/*
 * Builds a single-page shipment list form from one XML template item. The header strings and the
 * shipment table are all stored as named variables on that item, and Setkuldemenyek turns the
 * shipments into a numbered table with a closing totals row. CreateDocuments places the item on
 * one A4 page whose orientation follows Landscape. The base class calls CreateDocuments only on
 * the first output call, so set Landscape and the table before printing or saving.
 */
namespace Cimiratkitolto.Logic.Nyomtatvanyok
{
    using ceTe.BelleTor;
    using Cimiratkitolto.Logic.PdfTools;
    using Cimiratkitolto.Model;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;

    public class JegyzekNyomtatvanyManager : PdfManagerBase
    {

        /// <summary>
        /// The one template item behind every property. The page built later holds this same
        /// object, so it carries whatever variables were set on it.
        /// </summary>
        readonly PdfItemBase item;

        public JegyzekNyomtatvanyManager()
        {
            item = new PdfItemBase(XmlTemplates.JegyzekNyomtatvany);

            this.AddItem(item);
        }

        public string Felado { get { return item.GetProperty("Felado") as string; } set { item.SetProperty("Felado", value); } }

        public string FeladoTeljesCim { get { return item.GetProperty("FeladoTeljesCim") as string; } set { item.SetProperty("FeladoTeljesCim", value); } }

        public string MegallapodasAzonosito { get { return item.GetProperty("MegallapodasAzonosito") as string; } set { item.SetProperty("MegallapodasAzonosito", value); } }

        public string FelvevoPostahelyNev { get { return item.GetProperty("FelvevoPostahelyNev") as string; } set { item.SetProperty("FelvevoPostahelyNev", value); } }

        public string VevoKod { get { return item.GetProperty("VevoKod") as string; } set { item.SetProperty("VevoKod", value); } }

        public string FizMod { get { return item.GetProperty("FizMod") as string; } set { item.SetProperty("FizMod", value); } }

        public string Idoszak { get { return item.GetProperty("Idoszak") as string; } set { item.SetProperty("Idoszak", value); } }

        public string Datum { get { return item.GetProperty("Datum") as string; } set { item.SetProperty("Datum", value); } }

        DataTable KuldemenyekTable { get { return item.GetProperty("KuldemenyekTable") as DataTable; } set { item.SetProperty("KuldemenyekTable", value); } }


        public bool Landscape { get; set; }

        /// <summary>
        /// Fills ten unnamed columns by index: a running number from 1, the grouped identifier,
        /// CimzettNev, postcode, town, Tomeg, Ertek, the chosen Utanvetel amount, FizDij and the
        /// service text. An empty list yields a table holding only the totals row, with zero sums.
        /// </summary>
        public void Setkuldemenyek(IList<Kuldemeny> pKuldemenyek)
        {
            DataTable dt = new DataTable();

            for (int i = 0; i < 10; i++)
            {
                dt.Columns.Add();
            }

            int sorszam = 0;

            foreach (Kuldemeny k in pKuldemenyek)
            {
                sorszam++;

                DataRow dr = dt.NewRow();
                dr[0] = sorszam;
                dr[1] = k.GetTagoltAzonosito();
                dr[2] = k.CimzettNev;
                dr[3] = k.CimzettIranyitoszam;
                dr[4] = k.CimzettTelepules;
                dr[5] = k.Tomeg;
                dr[6] = k.Ertek;
                dr[7] = (k.IsFizDijalNoveltUv) ? k.FizDijjalNoveltUv : k.Utanvetel;
                // Shipments whose Szolgaltatasok contain "K_BER" show a fee of 0 here and are also
                // left out of the fee total below, so the column and its total agree.
                dr[8] = (k.Szolgaltatasok.Contains("K_BER")) ? 0 : k.FizDij;

                dr[9] = k.GetSzolgaltatasokDisplayStr();

                dt.Rows.Add(dr);
            }

            // The totals row leaves the number column empty and fills only the label, weight,
            // Utanvetel and fee cells. For weights 2 and 3 the weight cell holds 5.
            DataRow src = dt.NewRow();
            src[1] = "ÖSSZESEN";
            src[5] = pKuldemenyek.Sum(x => x.Tomeg);
            src[7] = pKuldemenyek.Sum(x => (x.IsFizDijalNoveltUv) ? x.FizDijjalNoveltUv : x.Utanvetel);
            src[8] = pKuldemenyek.Where(k =>!k.Szolgaltatasok.Contains("K_BER")).Sum(x => x.FizDij); 


            dt.Rows.Add(src);

            this.KuldemenyekTable = dt;
        }

        /// <summary>
        /// One document with one page whose orientation is read from Landscape at this moment.
        /// </summary>
        protected override void CreateDocuments(List<PdfDocument> documents)
        {

            PdfDocument document = new PdfDocument();

            PdfPage page = new PdfPage((Landscape) ? PageOrientation.Landscape : PageOrientation.Portrait);
            page.Elemek.Add(item);

            document.Pages.Add(page);

            documents.Add(document);
        }
    }
}
