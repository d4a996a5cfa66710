/*
 * Produces one form per shipment. TertivevenyItem exposes the template's variables as string
 * properties, and AddKuldemeny copies one shipment's recipient, sender and list data into a new
 * item and registers it with the base manager. CreateDocuments then gives each registered item its
 * own A4 page within a single document. All items must be added before the first print or save,
 * because the base class builds the documents only once and caches them.
 */
namespace Cimiratkitolto.Logic.Nyomtatvanyok
{
    using ceTe.BelleTor;
    using Cimiratkitolto.Logic.PdfTools;
    using Cimiratkitolto.Model;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Typed access to the template variables. Each property reads or writes the same-named entry,
    /// and a property that was never set reads back as null.
    /// </summary>
    public class TertivevenyItem: PdfItemBase
    {
        public TertivevenyItem(string xmlTemplate) : base(xmlTemplate)
        {

        }

        public string Ragszam { get { return GetProperty("Ragszam") as string; } set { SetProperty("Ragszam", value); } }

        public string Vonalkod { get { return GetProperty("Vonalkod") as string; } set { SetProperty("Vonalkod", value); } }

        public string Felvevohely { get { return GetProperty("Felvevohely") as string; } set { SetProperty("Felvevohely", value); } }

        public string FeladasDatuma { get { return GetProperty("FeladasDatuma") as string; } set { SetProperty("FeladasDatuma", value); } }

        public string Azonosito { get { return GetProperty("Azonosito") as string; } set { SetProperty("Azonosito", value); } }

        public string CimzettNev { get { return GetProperty("CimzettNev") as string; } set { SetProperty("CimzettNev", value); } }

        public string CimzettTelepules { get { return GetProperty("CimzettTelepules") as string; } set { SetProperty("CimzettTelepules", value); } }

        public string CimzettUtca { get { return GetProperty("CimzettUtca") as string; } set { SetProperty("CimzettUtca", value); } }

        public string CimzettIrsz { get { return GetProperty("CimzettIrsz") as string; } set { SetProperty("CimzettIrsz", value); } }

        public string FeladoNev { get { return GetProperty("FeladoNev") as string; } set { SetProperty("FeladoNev", value); } }

        public string FeladoTelepules { get { return GetProperty("FeladoTelepules") as string; } set { SetProperty("FeladoTelepules", value); } }

        public string FeladoUtca { get { return GetProperty("FeladoUtca") as string; } set { SetProperty("FeladoUtca", value); } }

        public string FeladoIrsz { get { return GetProperty("FeladoIrsz") as string; } set { SetProperty("FeladoIrsz", value); } }



        public string UgyfelAdat1 { get { return GetProperty("UgyfelAdat1") as string; } set { SetProperty("UgyfelAdat1", value); } }

        public string UgyfelAdat2 { get { return GetProperty("UgyfelAdat2") as string; } set { SetProperty("UgyfelAdat2", value); } }

        public string SKZ { get { return GetProperty("SKZ") as string; } set { SetProperty("SKZ", value); } }

    }

    public class TertivevenyManager : PdfManagerBase
    {
        /// <summary>
        /// The QR generator is only stored on the base class property here.
        /// </summary>
        public TertivevenyManager(QrKodManager qrKodGenerator) 
        {
            this.QrKodGenerator = qrKodGenerator;
        }

        /// <summary>
        /// X and Y default to 0 and become the item's position. Each call adds a new item, so
        /// adding the same shipment twice gives two pages.
        /// </summary>
        public void AddKuldemeny(Kuldemeny pKuldemeny,int X = 0,int Y = 0)
        {
            TertivevenyItem item = new TertivevenyItem(XmlTemplates.Tertiveveny);

            // Ragszam takes the grouped identifier form, while Vonalkod gets the plain Azonosito.
            item.Ragszam = pKuldemeny.GetTagoltAzonosito();
            item.Vonalkod = pKuldemeny.Azonosito;
            item.Felvevohely = pKuldemeny.Feladojegyzek.FelvevoHelyMegnevezes;
            // The date is written in the current culture's short date pattern.
            item.FeladasDatuma = pKuldemeny.Feladojegyzek.Feladas.ToShortDateString();
            // Azonosito is filled from the current user's identifier, not from the shipment.
            item.Azonosito = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;

            item.CimzettNev = pKuldemeny.CimzettNev;
            item.CimzettTelepules = pKuldemeny.CimzettTelepules;
            item.CimzettUtca = pKuldemeny.CimzettCim;
            item.CimzettIrsz = pKuldemeny.CimzettIranyitoszam;

            item.FeladoNev = pKuldemeny.Feladojegyzek.FeladoNev;
            item.FeladoTelepules = pKuldemeny.Feladojegyzek.FeladoTelepules;
            item.FeladoUtca = pKuldemeny.Feladojegyzek.FeladoTeljeKozelebbiCim;
            item.FeladoIrsz = pKuldemeny.Feladojegyzek.FeladoIranyitoszam;

            item.UgyfelAdat1 = pKuldemeny.UgyfelAdat1;
            item.UgyfelAdat2 = pKuldemeny.UgyfelAdat2;
            // SKZ is "X" when Kulonszolgaltatasok contains "K_SKZ" and empty otherwise. It reads
            // Kulonszolgaltatasok, not the Szolgaltatasok list used by the list forms.
            item.SKZ = (pKuldemeny.Kulonszolgaltatasok.Contains("K_SKZ"))? "X":string.Empty;

            item.X = X;
            item.Y = Y;

            this.AddItem(item);
        }

        public bool Landscape { get; set; }

        protected override void CreateDocuments(List<PdfDocument> documents)
        {
            PdfDocument document = new PdfDocument();

            // Creates one page per item, ignoring ItemPerPage. With no items the document is added
            // with no pages.
            foreach (PdfItemBase item in this._items ?? Enumerable.Empty<PdfItemBase>())
            {
                PdfPage page = new PdfPage(Landscape? PageOrientation.Landscape : PageOrientation.Portrait);

                page.Elemek.Add(item);
                document.Pages.Add(page);
            }

            documents.Add(document);
        }


    }
}
