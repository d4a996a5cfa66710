/*
 * Builds PDF address slips for a list of shipments. AddKuldemeny turns each shipment into a slip
 * item through GetUcsInverzCimirat, which fills the recipient and sender blocks and swaps them for
 * inverse shipments. CreateDocuments later puts those items into PDF documents under one
 * timestamped folder and then calls Mentes. The consignment table is built once, from the first
 * shipment added, and its counters advance with each slip, so the order of AddKuldemeny calls sets
 * the "n/m" numbering. GetPdfDokumentumByKuldemeny finds a shipment's document only after
 * CreateDocuments has assigned it.
 */
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;
using ceTe.BelleTor;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.Logic.Cimirat
{
    public class UzletiCsomagInverzCimiratManager : PdfManagerBase
    {
        private readonly QrKodBeallitasok _qrBeallitasok;
        /// <summary>
        /// The value and cash-on-delivery limits come in pairs: the Net values apply to A_176_NET
        /// shipments and the Uzleti values to every other service.
        /// </summary>
        private readonly int _tetelesErtekHatarNet;
        private readonly int _tetelesErtekHatarUzleti;
        private readonly int _tetelesUVHatarNet;
        private readonly int _tetelesUVHatarUzleti;
        protected CimiratNyomtatasBeallitas _cimiratBeallitasok;
        /// <summary>
        /// Keyed by the Id of each CIMVEZ shipment; it stays null until the first shipment is
        /// added.
        /// </summary>
        private Dictionary<long, SzallitmanyAdat> _szallitmanyAdatok;

        /// <summary>
        /// When no print settings are passed, they are loaded from BeallitasokManager. The QR
        /// settings are always loaded from it.
        /// </summary>
        public UzletiCsomagInverzCimiratManager(int ertekHatarUzleti, int ertekHatarNet, int uvHatarUzleti, int uvHatarNet, CimiratNyomtatasBeallitas cimiratNyomtatasBeallitas = null)
        {
            this._cimiratBeallitasok = cimiratNyomtatasBeallitas ?? new BeallitasokManager().GetCimiratNyomtatasBeallitas();
            this._qrBeallitasok = new BeallitasokManager().GetQrKodBeallitasok();
            this._tetelesErtekHatarUzleti = ertekHatarUzleti;
            this._tetelesErtekHatarNet = ertekHatarNet;
            this._tetelesUVHatarUzleti = uvHatarUzleti;
            this._tetelesUVHatarNet = uvHatarNet;
        }

        public void AddKuldemeny(Kuldemeny pKuldemeny) => this.AddItem(GetUcsInverzCimirat(pKuldemeny));

        /// <summary>
        /// Returns the document of the first item whose ID equals the shipment's Azonosito, or null
        /// when no item matches.
        /// </summary>
        public PdfDocument GetPdfDokumentumByKuldemeny(Kuldemeny pKuldemeny)
        {
            PdfItemBase pdfItemBase = this._items.FirstOrDefault<PdfItemBase>((Func<PdfItemBase, bool>)(i => i.ID == pKuldemeny.Azonosito));
            return pdfItemBase == null ? (PdfDocument)null : pdfItemBase.Document;
        }

        /// <summary>
        /// Sorts items into documents by type. A non-net inverse item gets a document of its own,
        /// other non-net items share document1, and net-parcel items share document2. Every item
        /// gets its own portrait page.
        /// </summary>
        protected override void CreateDocuments(List<PdfDocument> documents)
        {
            PdfDocument document1 = new PdfDocument();
            PdfDocument document2 = new PdfDocument();

            // One folder per run, named from the settings path and the current time to the second.
            string folderPath = string.Format("{0}\\{1}", _cimiratBeallitasok.sCimiratMentesiUtvonal, DateTime.Now.ToString("yyyyMMdd_HHmmss"));
            document1.FileName = string.Format("{0}\\lehivasos_csomag_cimaratok.pdf", folderPath);

            // The online-parcel file is named like the others, so it is saved and can be attached.
            document2.FileName = string.Format("{0}\\net_csomag_cimairatok.pdf", folderPath);

            // The foreach casts every item in _items, so any item of another type throws
            // InvalidCastException.
            foreach (UzletiCsomagInverzCimiratItem pItem in this._items)
            {
                if (!pItem.IsNetCsomag)
                {
                    if (pItem.IsInverz)
                    {
                        PdfDocument document3 = new PdfDocument();
                        PdfPage pPage = new PdfPage(PageOrientation.Portrait);
                        pItem.Document = document3;
                        pPage.Elemek.Add(pItem);
                        // Each inverse slip is saved in a file named after its KuldAzon.
                        document3.FileName = string.Format("{0}\\{1}.pdf", folderPath, pItem.KuldAzon);
                        document3.Pages.Add(pPage);
                        documents.Add(document3);
                    }
                    else
                    {
                        PdfPage pdfPage = new PdfPage(PageOrientation.Portrait);
                        pdfPage.Elemek.Add(pItem);
                        pItem.Document = document1;
                        document1.Pages.Add(pdfPage);
                    }
                }
                else
                {
                    PdfPage pPage = new PdfPage(PageOrientation.Portrait);
                    pPage.Elemek.Add(pItem);
                    pItem.Document = document2;
                    document2.Pages.Add(pPage);
                }
            }

            // The shared documents are added only when they have pages, so no empty files are
            // produced.
            if (document1.Pages.Count > 0)
            {
                documents.Add(document1);
            }

            if (document2.Pages.Count > 0)
            {
                documents.Add(document2);
            }
            // Mentes runs only after every document has been added to the list.
            Mentes();
        }

        private UzletiCsomagInverzCimiratItem GetUcsInverzCimirat(Kuldemeny pKuldemeny)
        {
            // The recipient-paid fee counts only when K_BER is among the extra services; otherwise
            // it is zero. It also feeds KfOsszeg.
            decimal cimzettFizetDij = pKuldemeny.Kulonszolgaltatasok != null && pKuldemeny.Kulonszolgaltatasok.Contains("K_BER") ? pKuldemeny.FizDij : Decimal.Zero;

            // The table is built from this shipment's Feladojegyzek. Later shipments reuse it even
            // if they belong to another list.
            if (this._szallitmanyAdatok == null)
                this.SetSzallitmanyAdatok(pKuldemeny.Feladojegyzek);

            var tetelesErtekHatar = pKuldemeny.Alapszolgaltatas == "A_176_NET" ? this._tetelesErtekHatarNet : this._tetelesErtekHatarUzleti;
            var tetelesUvHatar = pKuldemeny.Alapszolgaltatas == "A_176_NET" ? this._tetelesUVHatarNet : this._tetelesUVHatarUzleti;

            string s = string.Empty;
            // S, M and L map to labelled sizes. Any other non-empty code is printed as it is, and
            // null or empty prints nothing.
            if ("S".Equals(pKuldemeny.MeretKategoria))
            {
                s = "S-kicsi";
            }
            else if ("M".Equals(pKuldemeny.MeretKategoria))
            {
                s = "M-közepes";
            }
            else if ("L".Equals(pKuldemeny.MeretKategoria))
            {
                s = "L-nagy";
            }
            else if (!string.IsNullOrEmpty(pKuldemeny.MeretKategoria))
            {
                s = pKuldemeny.MeretKategoria;
            }

            string pXml;
            // Net parcels take priority. The custom inverse template is used only when an inverse
            // image setting exists and the shipment is inverse.
            if (pKuldemeny.Alapszolgaltatas == "A_176_NET")
            {
                pXml = XmlTemplates.CimiratNetCsomag;
            }
            else if (_cimiratBeallitasok.sInverzCimiratkep != null && pKuldemeny.IsInverz)
            {
                pXml = XmlTemplates.CimiratUzletiCsomagInverzEgyedi;
            }
            else
            {
                pXml = XmlTemplates.CimiratUzletiCsomagInverz;
            }

            var pItem = new UzletiCsomagInverzCimiratItem(pXml);
            pItem.ID = pKuldemeny.Azonosito;
            // For inverse shipments the recipient block shows the list's sender and the sender
            // block shows the shipment's recipient, as in the lines below.
            pItem.CimzettCim = pKuldemeny.IsInverz ? pKuldemeny.Feladojegyzek.FeladoTeljeKozelebbiCim : pKuldemeny.CimzettCimMegjegyzesNelkul;
            // Email and phone numbers are printed only when the matching setting flag is on.
            pItem.CimzettEmail = this._cimiratBeallitasok.bEmailCimzett ? (pKuldemeny.IsInverz ? pKuldemeny.Feladojegyzek.FeladoEmail : pKuldemeny.CimzettEmail) : string.Empty;
            // Exchange-inverse slips name the related base shipment, or just the label when it is
            // missing.
            pItem.Alapcsomag = pKuldemeny.IsCsereInverz ? ("ALAPCSOMAG: " + (pKuldemeny.KapcsolodoAlapKuldemeny == null ? "" : pKuldemeny.KapcsolodoAlapKuldemeny.RagszamRovid)) : string.Empty;
            pItem.CimzettFizet = cimzettFizetDij.ToString();
            pItem.CimzettIrsz = pKuldemeny.IsInverz ? pKuldemeny.Feladojegyzek.FeladoIranyitoszam : pKuldemeny.CimzettIranyitoszam;
            pItem.CimzettNev = pKuldemeny.IsInverz ? pKuldemeny.Feladojegyzek.FeladoNev : pKuldemeny.CimzettNev;
            pItem.CimzettTelefon = this._cimiratBeallitasok.bTelefonCimzett ? (pKuldemeny.IsInverz ? pKuldemeny.Feladojegyzek.FeladoTelefonszam : pKuldemeny.Telefonszam) : string.Empty;
            pItem.CimzettTelepulesNev = pKuldemeny.IsInverz ? pKuldemeny.Feladojegyzek.FeladoTelepules : pKuldemeny.CimzettTelepules;
            pItem.FeladoCimhely = pKuldemeny.IsInverz ? pKuldemeny.CimzettCimMegjegyzesNelkul : pKuldemeny.Feladojegyzek.FeladoTeljeKozelebbiCim;

            string feladasDatuma;
            if (!pKuldemeny.IsInverz)
            {
                feladasDatuma = pKuldemeny.Feladojegyzek.Feladas.ToShortDateString();
            }
            else
            {
                // Inverse slips show a range from the posting date to 90 days later.
                feladasDatuma = string.Format("{0} - {1}", pKuldemeny.Feladojegyzek.Feladas.ToShortDateString(), pKuldemeny.Feladojegyzek.Feladas.AddDays(90.0).ToShortDateString());
            }

            pItem.FeladasDatuma = feladasDatuma;
            pItem.Ertek = pKuldemeny.Ertek.ToString();
            pItem.FeOsszeg = "";
            pItem.FeladoEmail = this._cimiratBeallitasok.bEmail ? (pKuldemeny.IsInverz ? pKuldemeny.CimzettEmail : pKuldemeny.Feladojegyzek.FeladoEmail) : string.Empty;
            pItem.FeladoIrsz = pKuldemeny.IsInverz ? pKuldemeny.CimzettIranyitoszam : pKuldemeny.Feladojegyzek.FeladoIranyitoszam;
            pItem.FeladoNev = pKuldemeny.IsInverz ? pKuldemeny.CimzettNev : pKuldemeny.Feladojegyzek.FeladoNev;
            pItem.FeladoTelefon = this._cimiratBeallitasok.bTelefon ? (pKuldemeny.IsInverz ? pKuldemeny.CimzettTelefon : pKuldemeny.Feladojegyzek.FeladoTelefonszam) : string.Empty;
            pItem.FeladoTelepules = pKuldemeny.IsInverz ? pKuldemeny.CimzettTelepules : pKuldemeny.Feladojegyzek.FeladoTelepules;
            // A pickup postcode of "0000" prints as "collectable anywhere" instead of a place
            // name.
            pItem.FelvevoHely = string.Equals(pKuldemeny.Feladojegyzek.FelvevoHelyIrsz, "0000") ? "Bárhol felvehető" : pKuldemeny.Feladojegyzek.FelvevoHelyMegnevezes;
            // Fixnap is split into characters 1–4, 5–6 and 7–8 joined with dots, so a non-empty
            // value shorter than 8 characters throws.
            pItem.Fixnap = string.IsNullOrEmpty(pKuldemeny.Fixnap) ? "" : string.Format("Kézbesítés dátuma: {0}.{1}.{2}", pKuldemeny.Fixnap.Substring(0, 4), pKuldemeny.Fixnap.Substring(4, 2), pKuldemeny.Fixnap.Substring(6, 2));
            pItem.ImagesPath = "";
            pItem.QrKod = QrKodGenerator.GetQrCodeImage(pKuldemeny);
            pItem.Megjegyzes = pKuldemeny.IsInverz ? string.Empty : pKuldemeny.Megjegyzes;
            pItem.IsExtra = pKuldemeny.IsExtra;
            pItem.IsQrKodAktiv = this._qrBeallitasok.IsAktiv;
            pItem.IsNetCsomag = pKuldemeny.Tipus == "A_176_NET";
            pItem.IsInverz = pKuldemeny.IsInverz;
            pItem.IsPostaSzolgalati = pKuldemeny.Feladojegyzek.Megallapodas.Postaszolgalati;
            // The amount checked is the increased cash-on-delivery amount when IsFizDijalNoveltUv
            // is set, otherwise the plain one. Both comparisons are strict: with a value limit of
            // 100000, a value of 100000 gives false and 100001 gives true.
            pItem.IsV = ((pKuldemeny.IsFizDijalNoveltUv ? pKuldemeny.FizDijjalNoveltUv : pKuldemeny.Utanvetel) > tetelesUvHatar || pKuldemeny.Ertek > tetelesErtekHatar);
            pItem.IsSzallitmany = pKuldemeny.IsSzallitmanyKezelet;
            pItem.KezbHely = pKuldemeny.KezbHely;
            // For example, a recipient fee of 1500 and cash on delivery of 20000 print as 21500.
            pItem.KfOsszeg = string.Format("{0}", cimzettFizetDij + (pKuldemeny.IsFizDijalNoveltUv ? pKuldemeny.FizDijjalNoveltUv : pKuldemeny.Utanvetel));
            pItem.KuldAzon = pKuldemeny.Azonosito;
            // The first 13 characters get spaces after 2 and after 3 more, so ABCDEFGHIJKLM
            // becomes "AB CDE FGHIJKLM".
            pItem.KuldAzonBontott1 = pKuldemeny.Azonosito.Length > 13 ? pKuldemeny.Azonosito.Substring(0, 13).Insert(2, " ").Insert(6, " ") : string.Empty;
            // The rest is split 3/4/rest, so NOPQRSTUVW becomes "NOP QRST UVW". The second Insert
            // needs a remainder of at least 7 characters.
            pItem.KuldAzonBontott2 = pKuldemeny.Azonosito.Length > 13 ? pKuldemeny.Azonosito.Substring(13).Insert(3, " ").Insert(8, " ") : string.Empty;
            pItem.Kulonszolgaltatasok = pKuldemeny.GetKulonszolgString();
            pItem.OrzIdo = pKuldemeny.OrzesiIdo;
            pItem.IdoablakKezd = pKuldemeny.IdoablakKezd;
            pItem.IdoablakVeg = pKuldemeny.IdoablakVeg;
            pItem.PartnerKod = pKuldemeny.IsInverz ? "" : pKuldemeny.Partnerkod;
            // Prints "leader n/m" using the counter before it is increased. A VezerId missing from
            // the table throws KeyNotFoundException.
            pItem.SzallitmanyText = pKuldemeny.VezerId > 0L ? string.Format("{0} {1}/{2}", this._szallitmanyAdatok[pKuldemeny.VezerId].VezerAzon, this._szallitmanyAdatok[pKuldemeny.VezerId].Szamlalo, this._szallitmanyAdatok[pKuldemeny.VezerId].KuldemenyekSzama) : string.Empty;
            pItem.Tomeg = pKuldemeny.IsInverz ? string.Empty : pKuldemeny.Tomeg.ToString();
            pItem.UgyfelAdat1 = this._cimiratBeallitasok.bUgyfeladat1 ? pKuldemeny.UgyfelAdat1 : string.Empty;
            pItem.UgyfelAdat2 = this._cimiratBeallitasok.bUgyfeladat2 ? pKuldemeny.UgyfelAdat2 : string.Empty;
            pItem.UvOsszeg = pKuldemeny.IsFizDijalNoveltUv ? pKuldemeny.FizDijjalNoveltUv.ToString() : pKuldemeny.Utanvetel.ToString();
            pItem.VevoKod = string.Format("{0} Vevőkód: {1}", FelhasznaloEntity.AktualisFelhasznalo.FelhasznaloNev, FelhasznaloEntity.AktualisFelhasznalo.Azonosito);
            pItem.IdoAblak = pKuldemeny.Idoablak ?? string.Empty;
            pItem.FeladoSzamlaszam = pKuldemeny.IsInverz ? string.Empty : pKuldemeny.Feladojegyzek.Szamlaszam;
            pItem.MeretX = pKuldemeny.MeretX.ToString();
            pItem.MeretY = pKuldemeny.MeretY.ToString();
            pItem.MeretZ = pKuldemeny.MeretZ.ToString();
            pItem.MeretStr = s;
            pItem.HtmlTajekoztato = this._cimiratBeallitasok.sInverzCimiratkep;
            pItem.Hulladek = pKuldemeny.Hulladek;
            // The increase comes after the text is built, so the first member shows 1/m and the
            // next shows 2/m.
            if (pKuldemeny.VezerId > 0L)
                ++this._szallitmanyAdatok[pKuldemeny.VezerId].Szamlalo;
            return (UzletiCsomagInverzCimiratItem)pItem;
        }

        /// <summary>
        /// Makes one entry per CIMVEZ shipment, and a duplicate Id keeps the first entry.
        /// KuldemenyekSzama counts the shipments in the same list whose non-zero VezerId points at
        /// that leader.
        /// </summary>
        private void SetSzallitmanyAdatok(Feladojegyzek feladojegyzek)
        {
            this._szallitmanyAdatok = new Dictionary<long, SzallitmanyAdat>();
            foreach (Kuldemeny kuldemeny in ((IEnumerable<Kuldemeny>)feladojegyzek.Kuldemenyek).Where<Kuldemeny>((Func<Kuldemeny, bool>)(k => k.DijTipus == "CIMVEZ")))
            {
                Kuldemeny vezer = kuldemeny;
                if (!this._szallitmanyAdatok.ContainsKey(vezer.Id))
                {
                    SzallitmanyAdat szallitmanyAdat = new SzallitmanyAdat()
                    {
                        VezerAzon = vezer.Azonosito.Substring(0, 13).Insert(2, " ").Insert(6, " "),
                        KuldemenyekSzama = ((IEnumerable<Kuldemeny>)feladojegyzek.Kuldemenyek).Count<Kuldemeny>((Func<Kuldemeny, bool>)(k => k.VezerId != 0L && k.VezerId == vezer.Id)),
                        Szamlalo = 1
                    };
                    this._szallitmanyAdatok.Add(vezer.Id, szallitmanyAdat);
                }
            }
        }

        /// <summary>
        /// A5 portrait with every margin at zero.
        /// </summary>
        protected override PageDimensions GetDefaultDimension()
        {
            return new PageDimensions(PageSize.A5, PageOrientation.Portrait)
            {
                BottomMargin = 0.0f,
                TopMargin = 0.0f,
                LeftMargin = 0.0f,
                RightMargin = 0.0f
            };
        }

        /// <summary>
        /// Per-consignment values: the formatted leader identifier, the member count, and the
        /// 1-based number of the next slip.
        /// </summary>
        private class SzallitmanyAdat
        {
            public string VezerAzon { get; set; }

            public int KuldemenyekSzama { get; set; }

            public int Szamlalo { get; set; }
        }
    }
}
