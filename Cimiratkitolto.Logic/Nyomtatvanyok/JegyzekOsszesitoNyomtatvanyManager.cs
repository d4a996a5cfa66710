/*
 * Builds the summary variant of the shipment list: the same numbered table with a totals row as
 * the plain list form, plus OsszesenDB and OsszesenFT strings holding the shipment count and the
 * fee total. All values live as named variables on one template item created in the constructor,
 * and CreateDocuments puts that item on a single A4 page. The base class builds documents only on
 * the first output call, so Setkuldemenyek and Landscape must come before printing or saving.
 */
namespace Cimiratkitolto.Logic.Nyomtatvanyok
{
    using ceTe.BelleTor;
    using Cimiratkitolto.Logic.PdfTools;
    using Cimiratkitolto.Model;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;

    public class JegyzekOsszesitoNyomtatvanyManager : PdfManagerBase
    {
        /// <summary>
        /// The single template item that every property reads from and writes to, and that the page
        /// later draws.
        /// </summary>
        readonly PdfItemBase item;

        public JegyzekOsszesitoNyomtatvanyManager()
        {
            item = new PdfItemBase(XmlTemplates.JegyzekOsszesitoNyomtatvany);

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

        public string OsszesenDB { get { return item.GetProperty("OsszesenDB") as string; } set { item.SetProperty("OsszesenDB", value); } }

        public string OsszesenFT { get { return item.GetProperty("OsszesenFT") as string; } set { item.SetProperty("OsszesenFT", value); } }



        DataTable KuldemenyekTable { get { return item.GetProperty("KuldemenyekTable") as DataTable; } set { item.SetProperty("KuldemenyekTable", value); } }


        public bool Landscape { get; set; }

        /// <summary>
        /// Fills the table by index into ten unnamed columns, then sets both summary strings from
        /// the same list. Calling it again replaces all three variables together.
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
                // A shipment with "K_BER" in Szolgaltatasok shows fee 0 and is excluded from both
                // fee totals below.
                dr[8] = (k.Szolgaltatasok.Contains("K_BER")) ? 0 : k.FizDij;

                dr[9] = k.GetSzolgaltatasokDisplayStr();

                dt.Rows.Add(dr);
            }

            // The totals row fills only the label, weight, Utanvetel and fee cells. With an empty
            // list it is the only row and its sums are 0.
            DataRow src = dt.NewRow();
            src[1] = "ÖSSZESEN";
            src[5] = pKuldemenyek.Sum(x => x.Tomeg);
            src[7] = pKuldemenyek.Sum(x => (x.IsFizDijalNoveltUv) ? x.FizDijjalNoveltUv : x.Utanvetel);
            src[8] = pKuldemenyek.Where(k => !k.Szolgaltatasok.Contains("K_BER")).Sum(x => x.FizDij);


            dt.Rows.Add(src);

            this.KuldemenyekTable = dt;


            // Uses the same filter and sum as the fee cell of the totals row, turned into text
            // with the current culture. For fees 300 and 200 plus a "K_BER" shipment with 500, the
            // result is "500".
            this.OsszesenFT = pKuldemenyek.Where(k => !k.Szolgaltatasok.Contains("K_BER")).Sum(x => x.FizDij).ToString();
            // Counts every shipment, including "K_BER" ones whose fee is excluded above. An empty
            // list gives "0".
            this.OsszesenDB = pKuldemenyek.Count.ToString();

        }

        /// <summary>
        /// One document with a single page; orientation is taken from Landscape when this runs.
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
