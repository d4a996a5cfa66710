/*
 * Builds the international address-form PDF documents from shipments. A concrete subclass supplies
 * the item type through NemzetkoziItemLertehozas, and may add its own fields through
 * EgyediAdatokHozzadasa. KuldemenyHozzadasa fills one form per shipment with the sender,
 * recipient, category, document and first three customs rows. PotlapokHozzadas adds supplement
 * sheets for any customs rows after the third. CreateDocuments then lays the collected items out
 * into a single PdfDocument, which Nyomtatas or PDFKeszites save under the file name they set
 * first.
 */
using ceTe.BelleTor;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;
using ClsStr1;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;


namespace Cimiratkitolto.Logic.Cimirat
{
    /// <summary>
    /// Subclasses must implement the item factory; all other steps of filling and laying out forms
    /// are shared here.
    /// </summary>
    abstract class NemzetkoziManagerBase : PdfManagerBase
    {
        /// <summary>
        /// Sets the base class's Unicode flag before any document is built, for every derived
        /// manager.
        /// </summary>
        public NemzetkoziManagerBase()
        {
            bUseUnicode = true;
        }


        /// <summary>
        /// The country's upper-cased name; a code missing from the country list is given back as it is, upper-cased.
        /// </summary>
        protected string GetOrszagNev(string orszagKod)
        {
            // A null code that is not found gives an empty string. ToUpper follows the current
            // culture.
            return (GetOrszagByOrszagKod(orszagKod)?.sNevA ?? orszagKod ?? string.Empty).ToUpper();
        }

        /// <summary>
        /// Returns null when the code is not found in the country list.
        /// </summary>
        protected sclsOrszag GetOrszagByOrszagKod(string orszagKod)
        {
            // Hungary is answered in code, case-insensitively, without a database round trip. All
            // other codes are matched against sOrszId, also case-insensitively.
            if(String.Compare(orszagKod,"hu",true)==0)
            {
                // A new object is built on every call, so callers may change it without affecting
                // later lookups.
                return new sclsOrszag()
                {
                    sOrszId = "HU",
                    sNev = "Magyarország",
                    sLevVszlt = "",
                    sCsomVszlt = "",
                    sEMSVszlt = "",
                    sFaxVszlt = "",
                    sTavVszlt = "",
                    sHivoKod = "",
                    bShengeni = true,
                    sNevA = "Hungary"
                };
            }

            // Opens a global-database unit of work per call and loads the whole country list, then
            // scans it in memory. The first match wins, and a null code finds nothing here.
            using (UnitOfWorkGlobalDb uow = new UnitOfWorkGlobalDb())
            {
                return uow.Alapadatok.ListsclsOrszagok().FirstOrDefault(o => String.Compare(o.sOrszId, orszagKod, true) == 0);
            }

        }


        /// <summary>
        /// Used for both form pages and supplement pages, so an override changes the orientation of
        /// every page in the document.
        /// </summary>
        protected virtual PdfPage CreatePdfPage()
        {
            return new PdfPage(PageOrientation.Portrait);
        }

        /// <summary>
        /// Takes the forms in _items order, two to a page, then gives each supplement its own page
        /// after all the forms. For example, with five forms and two supplements the pages are
        /// [1,2], [3,4], [5], supplement 1, supplement 2. Supplements therefore do not sit next to
        /// their own shipment's form.
        /// </summary>
        protected override void CreateDocuments(List<PdfDocument> documents)
        {
            PdfDocument document = new PdfDocument()
            {
                FileName = _fileName
            };
            PdfPage page = CreatePdfPage();
            // Supplement items derive from PdfItemBase, not from NemzetkoziItemBase, so this
            // filter leaves them for the second loop.
            foreach (PdfItemBase item in _items.Where(i => i is NemzetkoziItemBase))
            {
                // A full page is closed only when the next item arrives, so the last page never
                // goes in here and must be added after the loop.
                if (page.Elemek.Count == 2)
                {
                    document.Pages.Add(page);
                    page = CreatePdfPage();
                }
                page.Elemek.Add(item);
            }
            // Runs even with no forms, so the document always begins with one page, which may be
            // empty.
            document.Pages.Add(page);

            foreach (PdfItemBase item in _items.Where(i => i is NemzetkoziPotlapItem))
            {
                PdfPage potlapPage = CreatePdfPage();
                potlapPage.Elemek.Add(item);
                document.Pages.Add(potlapPage);
            }

            documents.Add(document);

        }

        #region Nyomtatás
        /// <summary>
        /// Backing store for FileName, read by CreateDocuments.
        /// </summary>
        private string _fileName { get; set; }

        public string FileName
        {
            get
            {
                return _fileName;
            }
            set
            {
                _fileName = value;
            }
        }

        
        /// <summary>
        /// When PDF saving is turned on, the file is saved before printing starts. With it off,
        /// printing uses whatever file name was set earlier.
        /// </summary>
        public void Nyomtatas(System.Drawing.Printing.PrinterSettings ps, CimiratNyomtatasBeallitas cimiratBeallitasok)
        {
            if(cimiratBeallitasok.bPDFFajlKeszitese)
            {
                // Each save goes into a subfolder named after the current local time down to
                // milliseconds, under the configured path, with the same fixed file name inside.
                _fileName = String.Format("{0}\\{1}\\nemzetkozi_cimirat.pdf", cimiratBeallitasok.sCimiratMentesiUtvonal, DateTime.Now.ToString("yyyyMMdd_HHmmssfff"));
                Mentes();
            }
            Nyomtatas(ps);
        }

        public void PDFKeszites(string fileName)
        {
            _fileName = fileName;
            Mentes();
        }


        #endregion

        /// <summary>
        /// Returns the document of the first item whose ID equals the shipment's identifier, or
        /// null when none matches.
        /// </summary>
        public PdfDocument GetPdfDokumentumByKuldemeny(NemzetkoziKuldemeny pKuldemeny)
        {
            PdfItemBase item = _items.FirstOrDefault(i => i.ID == pKuldemeny.Azonosito);
            if (item == null)
                return null;
            return item.Document;
        }

        #region Küldemény hozzáadása

        /// <summary>
        /// The order matters: the common fields are filled first, so the subclass hook can
        /// overwrite them. The item is registered only when it is complete.
        /// </summary>
        public void KuldemenyHozzadasa(NemzetkoziKuldemeny nemztekoziKuldemeny,bool cimirat)
        {
            if (nemztekoziKuldemeny == null)
                throw new ArgumentNullException("nemztekoziKuldemeny");

            NemzetkoziItemBase item = NemzetkoziItemLertehozas();

            item.IsCimirat = cimirat;
            KozosenHasznalAdatokHozzadasa(item, nemztekoziKuldemeny);
            EgyediAdatokHozzadasa(item,nemztekoziKuldemeny);
            AddItem(item);

        }

        #endregion

        #region Potlapok létrehozása

        /// <summary>
        /// The first three customs rows are already printed on the form itself, so only rows from
        /// the fourth on go to supplements. Each supplement holds up to 15 rows. For example, 35
        /// rows leave 32 here: sheet 1 gets 15 rows, sheet 2 gets 15 and sheet 3 gets 2. With three
        /// rows or fewer, nothing is added.
        /// </summary>
        public void PotlapokHozzadas(NemzetkoziKuldemeny nemzetkoziKuldemeny)
        {
            if (nemzetkoziKuldemeny != null&&nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok!=null&&nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok.Count>3)
            {
                IEnumerable<NemzetkoziKuldemenyVamadat> potlapsorok = nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok.Skip(3);
                // Sheet numbers start again at 1 for each shipment.
                int sheetNumber = 1;

                foreach (IEnumerable<NemzetkoziKuldemenyVamadat> potlapsor in  potlapsorok.Chunk(15))
                {
                    NemzetkoziPotlapItem potlap = new NemzetkoziPotlapItem(XmlTemplates.NemzetkoziCimiratReszletezoPotlap);
                    potlap.KuldAzon = nemzetkoziKuldemeny.Azonosito;
                    potlap.SheetNumber = sheetNumber.ToString();
                    List<NemzetkoziPotlapSorItem> tartalom = new List<NemzetkoziPotlapSorItem>();

                    foreach (NemzetkoziKuldemenyVamadat tartalomSor in potlapsor)
                    {
                        // Values are formatted the same way as the three rows on the form, so the
                        // form and its supplements match.
                        NemzetkoziPotlapSorItem tartalomSorItem = new NemzetkoziPotlapSorItem()
                        {
                            Ertek=tartalomSor.AruErtek.ToString("N2")+" "+ nemzetkoziKuldemeny.Valutanem,
                            HSTarifa=tartalomSor.VamTarifakod,
                            Leiras=tartalomSor.AruMegnevezes,
                            Mennyiseg=tartalomSor.AruMennyiseg.ToString(CultureInfo.InvariantCulture),
                            NettoTomeg=(tartalomSor.NettoTomegMennyisegiEgyseg / 1000).ToString("N2"),
                            SzarmazasiOrszag=tartalomSor.SzarmazasiOrszag
                        };
                        tartalom.Add(tartalomSorItem);
                    }

                    potlap.TartalomBeallitas(tartalom);
                    AddItem(potlap);
                    sheetNumber++;
                }
            }
        }
        #endregion

        #region külemények hozzáadásának segédmetódusai
        /// <summary>
        /// Fills fields shared by every international form. The shipment's Feladojegyzek must not be
        /// null. A recipient country code missing from the list is printed as given.
        /// </summary>
        private void KozosenHasznalAdatokHozzadasa(NemzetkoziItemBase nemzetkoziItem            , NemzetkoziKuldemeny nemzetkoziKuldemeny)
        {
            nemzetkoziItem.KuldAzon = nemzetkoziKuldemeny.Azonosito;
            // Feladojegyzek.Megallapodas is also read below, so it must not be null either.
            nemzetkoziItem.FeladoNev = nemzetkoziKuldemeny.Feladojegyzek.FeladoNev;
            nemzetkoziItem.FeladoKozelebbiCim = nemzetkoziKuldemeny.Feladojegyzek.FeladoTeljeKozelebbiCim;
            nemzetkoziItem.FeladoIrsz = nemzetkoziKuldemeny.Feladojegyzek.FeladoIranyitoszam;
            nemzetkoziItem.FeladoHelyseg = nemzetkoziKuldemeny.Feladojegyzek.FeladoTelepules;
            nemzetkoziItem.CimzettNev = nemzetkoziKuldemeny.CimzettNev;
            nemzetkoziItem.CimzettKozelebbiCim = nemzetkoziKuldemeny.CimzettCim;
            nemzetkoziItem.CimzettIrsz = nemzetkoziKuldemeny.CimzettIranyitoszam;
            nemzetkoziItem.CimzettHelyseg = nemzetkoziKuldemeny.CimzettTelepules;
            nemzetkoziItem.CimzettOrszag = GetOrszagNev(nemzetkoziKuldemeny.CimzettOrszag);
            nemzetkoziItem.FeladoVamHiv = string.Empty;
            nemzetkoziItem.BruttoOsszeg = string.Empty;
            nemzetkoziItem.OsszErtek = nemzetkoziKuldemeny.Vamertek.ToString("N2") + " " + nemzetkoziKuldemeny.Valutanem;
            nemzetkoziItem.FelvevoHivatal = string.Empty;
            nemzetkoziItem.ImportorAzon = "";
            nemzetkoziItem.FeladasDatumIdo = "";
            // The month is written out in full in the current culture.
            nemzetkoziItem.FeladasDatuma = nemzetkoziKuldemeny.Feladojegyzek.Feladas.ToString("yyyy MMMM dd");
            nemzetkoziItem.AlairasKepFilePath = Application.Current.AlairaskepFilePath(nemzetkoziKuldemeny.Feladojegyzek.Megallapodas.Azonosito);
            nemzetkoziItem.PostaiFeladasiDij = "";

            // Each known category code ticks exactly one box; any other code ticks none. Only 999
            // also copies the explanation text.
            switch (nemzetkoziKuldemeny.KuldemenyKategoria)
            {

                case 999:
                    nemzetkoziItem.KuldemenykategoriaEgyeb = "X";
                    nemzetkoziItem.Magyarazat = nemzetkoziKuldemeny.KuldemenyKategoriaMagyarazat;
                    break;
                case 31:
                    nemzetkoziItem.KuldemenykategoriaAjandek = "X";
                    break;
                case 91:
                    nemzetkoziItem.KuldemenykategoriaOkmanyok = "X";
                    break;
                case 32:
                    nemzetkoziItem.KuldemenykategoriaAruminta = "X";
                    break;
                case 21:
                    nemzetkoziItem.KuldemenykategoriaVisszaru = "X";
                    break;
                case 11:
                    nemzetkoziItem.KuldemenykategoriaEladottAru = "X";
                    break;
            }
            nemzetkoziItem.Megjegyzesek = nemzetkoziKuldemeny.Megjegyzes;

            // All document fields are cleared first, so the loop below can treat an empty string
            // as a free slot.
            nemzetkoziItem.DokumentumTipusEngedely = "";
            nemzetkoziItem.DokumentumEngedely1 = "";
            nemzetkoziItem.DokumentumEngedely2 = "";

            nemzetkoziItem.DokumentumTipusBizonyitvany = "";
            nemzetkoziItem.DokumentumBizonyitvany1 = "";
            nemzetkoziItem.DokumentumBizonyitvany2 = "";

            nemzetkoziItem.DokumentumTipusSzamla = "";
            nemzetkoziItem.DokumentumSzamla1 = "";
            nemzetkoziItem.DokumentumSzamla2 = "";

            if (nemzetkoziKuldemeny.NemzetkoziKuldemenyDokumentumok != null)
            {

                foreach (NemzetkoziKuldemenyDokumentum kuldemenyDokumentum in nemzetkoziKuldemeny.NemzetkoziKuldemenyDokumentumok)
                {
                    // Each group has two number slots. The first two documents of a group fill
                    // them in order, and any further ones still tick the group's box but their
                    // numbers are dropped. Document types not listed here are ignored.
                    switch ((NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok)kuldemenyDokumentum.DokumentumTipus)
                    {
                        case NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.KiviteliEngedely: //engedélykérelem
                        case NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.BehozataliEngedely: //egyéb
                            nemzetkoziItem.DokumentumTipusEngedely = "X";
                            if (nemzetkoziItem.DokumentumEngedely1 == "")
                            {
                                nemzetkoziItem.DokumentumEngedely1 = kuldemenyDokumentum.DokumentumAzonositoSzam;
                            }
                            else if (nemzetkoziItem.DokumentumEngedely2 == "")
                            {
                                nemzetkoziItem.DokumentumEngedely2 = kuldemenyDokumentum.DokumentumAzonositoSzam;
                            }
                            break;
                        case NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.SzarmazasiTanusitvany:
                            nemzetkoziItem.DokumentumTipusBizonyitvany = "X";
                            if (nemzetkoziItem.DokumentumBizonyitvany1 == "")
                            {
                                nemzetkoziItem.DokumentumBizonyitvany1 = kuldemenyDokumentum.DokumentumAzonositoSzam;
                            }
                            else if (nemzetkoziItem.DokumentumBizonyitvany2 == "")
                            {
                                nemzetkoziItem.DokumentumBizonyitvany2 = kuldemenyDokumentum.DokumentumAzonositoSzam;
                            }
                            break;
                        // Both invoice types share one box and one pair of slots.
                        case NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.ProformaSzamla:
                        case NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.KereskedelmiSzamla:
                            nemzetkoziItem.DokumentumTipusSzamla = "X";
                            if (nemzetkoziItem.DokumentumSzamla1 == "")
                            {
                                nemzetkoziItem.DokumentumSzamla1 = kuldemenyDokumentum.DokumentumAzonositoSzam;
                            }
                            else if (nemzetkoziItem.DokumentumSzamla2 == "")
                            {
                                nemzetkoziItem.DokumentumSzamla2 = kuldemenyDokumentum.DokumentumAzonositoSzam;
                            }
                            break;
                    }
                }
            }
            nemzetkoziItem.Szamlaszam = string.Empty;

            TartalomLeirasHozzadasa(nemzetkoziItem, nemzetkoziKuldemeny);
        }

        /// <summary>
        /// Fills slots 1 to 3 from the first three customs rows. ElementAtOrDefault gives null past
        /// the end, so missing rows, or null rows, leave their slots untouched.
        /// </summary>
        private void TartalomLeirasHozzadasa(NemzetkoziItemBase nemzetkoziItem, NemzetkoziKuldemeny nemzetkoziKuldemeny)
        {
            if (nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok != null)
            {
                NemzetkoziKuldemenyVamadat tetel1 = nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok.ElementAtOrDefault(0);

                if (tetel1 != null)
                {
                    nemzetkoziItem.Tartalom1Leiras = tetel1.AruMegnevezes;
                    nemzetkoziItem.Tartalom1Mennyiseg = tetel1.AruMennyiseg.ToString(CultureInfo.InvariantCulture);
                    // The stored net quantity is divided by 1000 and formatted with two decimals
                    // in the current culture. The quantity is formatted in the invariant culture
                    // instead.
                    nemzetkoziItem.Tartalom1NettoTomeg = (tetel1.NettoTomegMennyisegiEgyseg / 1000).ToString("N2");
                    nemzetkoziItem.Tartalom1Ertek = tetel1.AruErtek.ToString("N2") + " " + nemzetkoziKuldemeny.Valutanem;
                    nemzetkoziItem.Tartalom1HSTarifa = tetel1.VamTarifakod;
                    nemzetkoziItem.Tartalom1SzarmazasiOrszag = tetel1.SzarmazasiOrszag;
                }


                NemzetkoziKuldemenyVamadat tetel2 = nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok.ElementAtOrDefault(1);

                if (tetel2 != null)
                {
                    nemzetkoziItem.Tartalom2Leiras = tetel2.AruMegnevezes;
                    nemzetkoziItem.Tartalom2Mennyiseg = tetel2.AruMennyiseg.ToString(CultureInfo.InvariantCulture);
                    nemzetkoziItem.Tartalom2NettoTomeg = (tetel2.NettoTomegMennyisegiEgyseg / 1000).ToString("N2");
                    nemzetkoziItem.Tartalom2Ertek = tetel2.AruErtek.ToString("N2") + " " + nemzetkoziKuldemeny.Valutanem;
                    nemzetkoziItem.Tartalom2HSTarifa = tetel2.VamTarifakod;
                    nemzetkoziItem.Tartalom2SzarmazasiOrszag = tetel2.SzarmazasiOrszag;
                }

                NemzetkoziKuldemenyVamadat tetel3 = nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok.ElementAtOrDefault(2);

                if (tetel3 != null)
                {
                    nemzetkoziItem.Tartalom3Leiras = tetel3.AruMegnevezes;
                    nemzetkoziItem.Tartalom3Mennyiseg = tetel3.AruMennyiseg.ToString(CultureInfo.InvariantCulture);
                    nemzetkoziItem.Tartalom3NettoTomeg = (tetel3.NettoTomegMennyisegiEgyseg / 1000).ToString("N2");
                    nemzetkoziItem.Tartalom3Ertek = tetel3.AruErtek.ToString("N2") + " " + nemzetkoziKuldemeny.Valutanem;
                    nemzetkoziItem.Tartalom3HSTarifa = tetel3.VamTarifakod;
                    nemzetkoziItem.Tartalom3SzarmazasiOrszag = tetel3.SzarmazasiOrszag;
                }
            }

        }


        /// <summary>
        /// Runs after the common fields are filled and before the item is registered; it does
        /// nothing by default.
        /// </summary>
        protected virtual void EgyediAdatokHozzadasa(NemzetkoziItemBase nemzetkoziItem, NemzetkoziKuldemeny nemzetkoziKuldemeny)
        {

            
        }

        /// <summary>
        /// Must return a new item built from the subclass's form template; KuldemenyHozzadasa fills
        /// it.
        /// </summary>
        protected abstract NemzetkoziItemBase NemzetkoziItemLertehozas();

        #endregion
    }


}
