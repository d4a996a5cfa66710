/*
 * Builds business-package address labels as PDF pages. Each shipment passed to AddKuldemeny
 * becomes a label item that is filled from the shipment, its posting list, the print settings and
 * the QR settings, and is handed to the base class's AddItem. CreateDocuments later reads the
 * items back from _items and places them on pages according to the configured label layout: two
 * per A4 portrait page in the normal format, or one per page in the two roll formats.
 * GetDefaultDimension supplies the matching page sizes. Shipment-group data is built once from the
 * first shipment's posting list and shared by every later label. Nyomtatas can set a timestamped
 * file name and call Mentes before it delegates printing to the base class.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.Linq;
using Cimiratkitolto.Logic.PdfTools;
using static Cimiratkitolto.Logic.PdfTools.XmlTemplates;
using Cimiratkitolto.Model;
using ceTe.BelleTor;
using Cimiratkitolto.Logic;

namespace Cimiratkitolto.Logic.Cimirat
{
    public class UzletiCsomagNormalCimiratManager : PdfManagerBase
    {
        /// <summary>
        /// Stays null until Nyomtatas runs with PDF output enabled, and CreateDocuments copies
        /// whatever value it holds into the document's FileName.
        /// </summary>
        private string _fileName { get; set; }
        /// <summary>
        /// Decides the page layout and item positions, which optional sender and recipient fields
        /// appear, and the texts of the left and right label slots.
        /// </summary>
        private readonly CimiratNyomtatasBeallitas _beallitasok;
        private readonly QrKodBeallitasok _qrBeallitasok;
        /// <summary>
        /// Value limit for IsV: when a shipment has no KezelesiMod, a declared value above this
        /// limit gives it handling mode 3.
        /// </summary>
        private readonly int _tetelesErtekHatar;
        /// <summary>
        /// Cash-on-delivery limit for IsV. It is compared with FizDijjalNoveltUv when
        /// IsFizDijalNoveltUv is set, otherwise with Utanvetel.
        /// </summary>
        private readonly int _tetelesUVHatar;
        /// <summary>
        /// Keyed by the leader shipment's Id. It is null until the first label is built and is
        /// never rebuilt, so every shipment added to one instance must come from the same posting
        /// list. A VezerId that is missing from it makes the indexer throw KeyNotFoundException.
        /// </summary>
        private Dictionary<long, SzallitmanyAdat> _szallitmanyAdatok;

        /// <summary>
        /// Per-group data: the leader identifier split with spaces, the number of member shipments,
        /// and a counter that starts at 1 and grows by one for each label built for the group.
        /// </summary>
        private class SzallitmanyAdat
        {
            public string VezerAzon { get; set; }
            public int KuldemenyekSzama { get; set; }
            public int Szamlalo { get; set; }
        }

        /// <summary>
        /// Explicit print settings take priority over the stored ones. QR settings are loaded from
        /// BeallitasokManager in every case.
        /// </summary>
        public UzletiCsomagNormalCimiratManager(int ertekHatar, int uvHatar, CimiratNyomtatasBeallitas pBeallitasok = null)
        {
            var manager = new BeallitasokManager();
            _beallitasok = pBeallitasok ?? manager.GetCimiratNyomtatasBeallitas();
            _qrBeallitasok = manager.GetQrKodBeallitasok();
            _tetelesErtekHatar = ertekHatar;
            _tetelesUVHatar = uvHatar;
        }

        public void AddKuldemeny(Kuldemeny pKuldemeny)
        {
            AddItem(GetUcsNormalCimirat(pKuldemeny));
        }

        /// <summary>
        /// Produces exactly one document. An item is added to the current page before its position
        /// is set, which works because the page holds the item reference and later changes to the
        /// item still apply.
        /// </summary>
        protected override void CreateDocuments(List<PdfDocument> documents)
        {
            var currentDoc = new PdfDocument { FileName = _fileName };
            PdfPage page;

            if (_beallitasok.sEtikettElhelyezkedese == NyomtatvanyFormatuma.Normal
                || _beallitasok.sEtikettElhelyezkedese == NyomtatvanyFormatuma.TekercsEgymasAlatt)
            {
                page = new PdfPage(PageOrientation.Portrait);
            }
            else
            {
                page = new PdfPage(PageOrientation.Landscape);
            }

            page.Dimensions = GetDefaultDimension();

            // Counts the items on the current page. Only the normal format lets it reach 2; the
            // roll formats reset it after every item.
            int i = 0;
            foreach (UzletiCsomagNormalCimiratItem item in _items)
            {
                page.Elemek.Add(item);
                ++i;
                // Position follows the layout. The normal format uses the configured offsets, the
                // stacked roll format uses fixed -18,0, and any other format uses 10,0.
                if (_beallitasok.sEtikettElhelyezkedese == NyomtatvanyFormatuma.Normal)
                {
                    item.X = _beallitasok.iNormalUzletiX;
                    item.Y = _beallitasok.iNormalUzletiY;
                }
                else if (_beallitasok.sEtikettElhelyezkedese == NyomtatvanyFormatuma.TekercsEgymasAlatt)
                {
                    item.X = -18;
                    item.Y = 0;
                }
                else
                {
                    item.X = 10;
                    item.Y = 0;
                }

                // In both roll formats every item closes its page at once, so each label gets its
                // own page, oriented to match the format.
                if (_beallitasok.sEtikettElhelyezkedese == NyomtatvanyFormatuma.TekercsEgymasMellett)
                {
                    item.Eltolas = 0;
                    currentDoc.Pages.Add(page);
                    i = 0;
                    page = new PdfPage(PageOrientation.Landscape);
                    page.Dimensions = GetDefaultDimension();
                }
                else if (_beallitasok.sEtikettElhelyezkedese == NyomtatvanyFormatuma.TekercsEgymasAlatt)
                {
                    item.Eltolas = 0;
                    currentDoc.Pages.Add(page);
                    i = 0;
                    page = new PdfPage(PageOrientation.Portrait);
                    page.Dimensions = GetDefaultDimension();

                }
                else if (i == 2)
                {
                    item.Eltolas = _beallitasok.iNormalUzletiEltolas;
                    item.NeedEltolas = true;

                    currentDoc.Pages.Add(page);
                    i = 0;
                    page = new PdfPage(PageOrientation.Portrait);
                    page.Dimensions = GetDefaultDimension();
                }
                else
                {
                    item.Eltolas = 0;
                }
            }

            // Adds a trailing half-filled page only in the normal format. With no items at all, i
            // is 0, so the document gets no pages.
            if ((i != 0) && (_beallitasok.sEtikettElhelyezkedese == NyomtatvanyFormatuma.Normal))
            {
                currentDoc.Pages.Add(page);
            }

            documents.Add(currentDoc);
        }

        /// <summary>
        /// Builds one label. The two branches differ only in the template passed to the item; their
        /// field mappings match line for line. Both branches read Feladojegyzek and its
        /// Megallapodas without null checks.
        /// </summary>
        private UzletiCsomagNormalCimiratItem GetUcsNormalCimirat(Kuldemeny pKuldemeny)
        {
            // The fee goes on the label only when the special-service string contains "K_BER". It
            // appears as CimzettFizet and is also added to the cash-on-delivery amount in
            // KfOsszeg. For example, FizDij 1500 with Utanvetel 10000 gives KfOsszeg "11500";
            // without K_BER, KfOsszeg is "10000".
            decimal kfOsszeg = pKuldemeny.Kulonszolgaltatasok != null && pKuldemeny.Kulonszolgaltatasok.Contains("K_BER")
                                   ? pKuldemeny.FizDij : 0;

            // The group lookup is built from the first shipment's posting list and reused for
            // every later call on this instance.
            if (_szallitmanyAdatok == null)
            {
                SetSzallitmanyAdatok(pKuldemeny.Feladojegyzek);
            }

            UzletiCsomagNormalCimiratItem result;
            // The stacked roll layout uses its own template; every other layout uses the normal
            // template.
            if (_beallitasok.sEtikettElhelyezkedese == NyomtatvanyFormatuma.TekercsEgymasAlatt)
            {
                // Identifiers longer than 13 characters are split in two. The first 13 characters
                // are grouped 2-3-8: Insert(6) counts the space already added, so ABCDEFGHIJKLM
                // becomes "AB CDE FGHIJKLM". The rest is grouped 3-4-rest. With K_DOK the document
                // id is "D" plus the first 13 characters grouped 3-3-8, which needs an identifier
                // of at least 13 characters. Fixnap must have at least 8 characters and is shown
                // as chars 1-4, 5-6 and 7-8 joined by dots. K_CSE requires KapcsolodoInverz to be
                // set.
                result = new UzletiCsomagNormalCimiratItem(CimiratUzletiCsomagEtikettEgymasAlatt)
                {
                    CimzettCim = pKuldemeny.CimzettCimMegjegyzesNelkul,
                    CimzettEmail = _beallitasok.bEmailCimzett ? pKuldemeny.CimzettEmail : String.Empty,
                    CimzettFizet = kfOsszeg.ToString(),
                    CimzettIrsz = pKuldemeny.CimzettIranyitoszam,
                    CimzettNev = pKuldemeny.CimzettNev,
                    QrKod = QrKodGenerator.GetQrCodeImage(pKuldemeny),
                    IsQrKodAktiv = _qrBeallitasok.IsAktiv,
                    CimzettTelefon = _beallitasok.bTelefonCimzett ? pKuldemeny.Telefonszam : String.Empty,
                    CimzettTelepulesNev = pKuldemeny.CimzettTelepules,
                    FeladoCimhely = pKuldemeny.Feladojegyzek.FeladoTeljeKozelebbiCim,
                    FeladasDatuma = string.Format("DÁTUM: {0}", pKuldemeny.Feladojegyzek.Feladas.ToShortDateString()),
                    EnyText = string.Format("{0}", (pKuldemeny.Tomeg > 40000
                                                        ? "Érték:"
                                                        : "Értéknyilvánítás:")),
                    EnyTextOsszeg = string.Format("*{0}* Ft", pKuldemeny.Ertek),
                    FeladoEmail = _beallitasok.bEmail ? pKuldemeny.Feladojegyzek.FeladoEmail : String.Empty,
                    FeladoIrsz = pKuldemeny.Feladojegyzek.FeladoIranyitoszam,
                    FeladoNev = pKuldemeny.Feladojegyzek.FeladoNev,
                    FeladoTelefon = _beallitasok.bTelefon ? pKuldemeny.Feladojegyzek.FeladoTelefonszam : String.Empty,
                    FeladoTelepules = pKuldemeny.Feladojegyzek.FeladoTelepules,
                    FelvevoHely = pKuldemeny.Feladojegyzek.FelvevoHelyMegnevezes,
                    Fixnap = string.IsNullOrEmpty(pKuldemeny.Fixnap) ? "" : string.Format("Kézbesítés dátuma: {0}.{1}.{2}",
                                   pKuldemeny.Fixnap.Substring(0, 4),
                                   pKuldemeny.Fixnap.Substring(4, 2),
                                   pKuldemeny.Fixnap.Substring(6, 2)),
                    IdoablakKezd = pKuldemeny.IdoablakKezd,
                    IdoablakVeg = pKuldemeny.IdoablakVeg,
                    ImagesPath = String.Empty,
                    IsExtra = pKuldemeny.IsExtra,
                    IsPostaSzolgalati = pKuldemeny.Feladojegyzek.Megallapodas.Postaszolgalati,
                    IsV = (pKuldemeny.KezelesiMod ?? ((pKuldemeny.IsFizDijalNoveltUv ? pKuldemeny.FizDijjalNoveltUv : pKuldemeny.Utanvetel) > _tetelesUVHatar || pKuldemeny.Ertek > _tetelesErtekHatar
                                                          ? 3 : 0)) == 3,
                    DokAzon = pKuldemeny.Kulonszolgaltatasok != null && pKuldemeny.Kulonszolgaltatasok.Contains("K_DOK") ? "D" + pKuldemeny.Azonosito.Substring(0, 13) : string.Empty,
                    DokAzonBontott = pKuldemeny.Kulonszolgaltatasok != null && pKuldemeny.Kulonszolgaltatasok.Contains("K_DOK") ? ("D" + pKuldemeny.Azonosito.Substring(0, 13)).Insert(3, " ").Insert(7, " ") : string.Empty,
                    IsSzallitmany = pKuldemeny.IsSzallitmanyKezelet,
                    BalEtikett = (int)_beallitasok.sEtikettBeallitasokBal,
                    BalEtikettText = _beallitasok.sEtikettBeallitasok_SzabadszovegBal,
                    JobbEtikett = (int)_beallitasok.sEtikettBeallitasokJobb,
                    JobbEtikettText = _beallitasok.sEtikettBeallitasok_SzabadszovegJobb,
                    KezbHely = pKuldemeny.KezbHely,
                    KfOsszeg = string.Format("{0}", kfOsszeg + (pKuldemeny.IsFizDijalNoveltUv ? pKuldemeny.FizDijjalNoveltUv : pKuldemeny.Utanvetel)),
                    KuldAzon = pKuldemeny.Azonosito,
                    KuldAzonBontott1 = pKuldemeny.Azonosito.Length > 13 ? pKuldemeny.Azonosito.Substring(0, 13).Insert(2, " ").Insert(6, " ") : string.Empty,
                    KuldAzonBontott2 = pKuldemeny.Azonosito.Length > 13 ? pKuldemeny.Azonosito.Substring(13).Insert(3, " ").Insert(8, " ") : string.Empty,
                    Kulonszolgaltatasok = pKuldemeny.GetKulonszolgString(),
                    OrzIdo = pKuldemeny.OrzesiIdo,
                    PartnerKod = pKuldemeny.Partnerkod,
                    SzallitmanyText = SzallitmanyTextKiszamitas(pKuldemeny),
                    Tomeg = (pKuldemeny.Tomeg / 1000m).ToString("N2"),
                    UgyfelAdat1 = _beallitasok.bUgyfeladat1 ? pKuldemeny.UgyfelAdat1 : string.Empty,
                    UgyfelAdat2 = _beallitasok.bUgyfeladat2 ? pKuldemeny.UgyfelAdat2 : string.Empty,
                    Megjegyzes = pKuldemeny.Megjegyzes,
                    UvOsszeg = pKuldemeny.IsFizDijalNoveltUv ? pKuldemeny.FizDijjalNoveltUv.ToString() : pKuldemeny.Utanvetel.ToString(),
                    VevoKod = String.Format("{0} Vevőkód: {1}", FelhasznaloEntity.AktualisFelhasznalo.FelhasznaloNev, FelhasznaloEntity.AktualisFelhasznalo.Azonosito),
                    IdoAblak = pKuldemeny.Idoablak ?? string.Empty,
                    Cserecsomag = pKuldemeny.Kulonszolgaltatasok != null && pKuldemeny.Kulonszolgaltatasok.Contains("K_CSE")
                                                        ? "CSERECSOMAG " + pKuldemeny.KapcsolodoInverz.RagszamRovid
                                                        : string.Empty
                };
            }
            else
            {
                // IsV uses KezelesiMod when present. Otherwise it becomes 3 if the
                // cash-on-delivery amount or the value exceeds its limit. For example, KezelesiMod
                // null, Utanvetel 60000 and a limit of 50000 give 3, so IsV is true. Tomeg is
                // divided by 1000 and shown with two decimals, so 2500 becomes "2.50" under the
                // current culture's separator; above 40000 the value caption switches to "Érték:".
                result = new UzletiCsomagNormalCimiratItem(CimiratUzletiCsomagNormal)
                {
                    CimzettCim = pKuldemeny.CimzettCimMegjegyzesNelkul,
                    CimzettEmail = _beallitasok.bEmailCimzett ? pKuldemeny.CimzettEmail : String.Empty,
                    CimzettFizet = kfOsszeg.ToString(),
                    CimzettIrsz = pKuldemeny.CimzettIranyitoszam,
                    CimzettNev = pKuldemeny.CimzettNev,
                    QrKod = QrKodGenerator.GetQrCodeImage(pKuldemeny),
                    IsQrKodAktiv = _qrBeallitasok.IsAktiv,
                    CimzettTelefon = _beallitasok.bTelefonCimzett ? pKuldemeny.Telefonszam : String.Empty,
                    CimzettTelepulesNev = pKuldemeny.CimzettTelepules,
                    FeladoCimhely = pKuldemeny.Feladojegyzek.FeladoTeljeKozelebbiCim,
                    FeladasDatuma = string.Format("DÁTUM: {0}", pKuldemeny.Feladojegyzek.Feladas.ToShortDateString()),
                    EnyText = string.Format("{0}", (pKuldemeny.Tomeg > 40000
                                                        ? "Érték:"
                                                        : "Értéknyilvánítás:")),

                    EnyTextOsszeg = string.Format("*{0}* Ft", pKuldemeny.Ertek),
                    FeladoEmail = _beallitasok.bEmail ? pKuldemeny.Feladojegyzek.FeladoEmail : String.Empty,
                    FeladoIrsz = pKuldemeny.Feladojegyzek.FeladoIranyitoszam,
                    FeladoNev = pKuldemeny.Feladojegyzek.FeladoNev,
                    FeladoTelefon = _beallitasok.bTelefon ? pKuldemeny.Feladojegyzek.FeladoTelefonszam : String.Empty,
                    FeladoTelepules = pKuldemeny.Feladojegyzek.FeladoTelepules,
                    FelvevoHely = pKuldemeny.Feladojegyzek.FelvevoHelyMegnevezes,
                    Fixnap = string.IsNullOrEmpty(pKuldemeny.Fixnap) ? "" : string.Format("Kézbesítés dátuma: {0}.{1}.{2}",
                                   pKuldemeny.Fixnap.Substring(0, 4),
                                   pKuldemeny.Fixnap.Substring(4, 2),
                                   pKuldemeny.Fixnap.Substring(6, 2)),
                    IdoablakKezd = pKuldemeny.IdoablakKezd,
                    IdoablakVeg = pKuldemeny.IdoablakVeg,
                    ImagesPath = String.Empty,
                    IsExtra = pKuldemeny.IsExtra,
                    IsPostaSzolgalati = pKuldemeny.Feladojegyzek.Megallapodas.Postaszolgalati,
                    IsV = (pKuldemeny.KezelesiMod ?? ((pKuldemeny.IsFizDijalNoveltUv ? pKuldemeny.FizDijjalNoveltUv : pKuldemeny.Utanvetel) > _tetelesUVHatar || pKuldemeny.Ertek > _tetelesErtekHatar
                                                          ? 3 : 0)) == 3,
                    DokAzon = pKuldemeny.Kulonszolgaltatasok != null && pKuldemeny.Kulonszolgaltatasok.Contains("K_DOK") ? "D" + pKuldemeny.Azonosito.Substring(0, 13) : string.Empty,
                    DokAzonBontott = pKuldemeny.Kulonszolgaltatasok != null && pKuldemeny.Kulonszolgaltatasok.Contains("K_DOK") ? ("D" + pKuldemeny.Azonosito.Substring(0, 13)).Insert(3, " ").Insert(7, " ") : string.Empty,
                    IsSzallitmany = pKuldemeny.IsSzallitmanyKezelet,
                    BalEtikett = (int)_beallitasok.sEtikettBeallitasokBal,
                    BalEtikettText = _beallitasok.sEtikettBeallitasok_SzabadszovegBal,
                    JobbEtikett = (int)_beallitasok.sEtikettBeallitasokJobb,
                    JobbEtikettText = _beallitasok.sEtikettBeallitasok_SzabadszovegJobb,
                    KezbHely = pKuldemeny.KezbHely,
                    KfOsszeg = string.Format("{0}", kfOsszeg + (pKuldemeny.IsFizDijalNoveltUv ? pKuldemeny.FizDijjalNoveltUv : pKuldemeny.Utanvetel)),
                    KuldAzon = pKuldemeny.Azonosito,
                    KuldAzonBontott1 = pKuldemeny.Azonosito.Length > 13 ? pKuldemeny.Azonosito.Substring(0, 13).Insert(2, " ").Insert(6, " ") : string.Empty,
                    KuldAzonBontott2 = pKuldemeny.Azonosito.Length > 13 ? pKuldemeny.Azonosito.Substring(13).Insert(3, " ").Insert(8, " ") : string.Empty,
                    Kulonszolgaltatasok = pKuldemeny.GetKulonszolgString(),
                    OrzIdo = pKuldemeny.OrzesiIdo,
                    PartnerKod = pKuldemeny.Partnerkod,
                    SzallitmanyText = SzallitmanyTextKiszamitas(pKuldemeny),
                    Tomeg = (pKuldemeny.Tomeg / 1000m).ToString("N2"),
                    UgyfelAdat1 = _beallitasok.bUgyfeladat1 ? pKuldemeny.UgyfelAdat1 : string.Empty,
                    UgyfelAdat2 = _beallitasok.bUgyfeladat2 ? pKuldemeny.UgyfelAdat2 : string.Empty,
                    Megjegyzes = pKuldemeny.Megjegyzes,
                    UvOsszeg = pKuldemeny.IsFizDijalNoveltUv ? pKuldemeny.FizDijjalNoveltUv.ToString() : pKuldemeny.Utanvetel.ToString(),
                    VevoKod = String.Format("{0} Vevőkód: {1}", FelhasznaloEntity.AktualisFelhasznalo.FelhasznaloNev, FelhasznaloEntity.AktualisFelhasznalo.Azonosito),
                    IdoAblak = pKuldemeny.Idoablak ?? string.Empty,
                    Cserecsomag = pKuldemeny.Kulonszolgaltatasok != null && pKuldemeny.Kulonszolgaltatasok.Contains("K_CSE")
                                                        ? "CSERECSOMAG " + pKuldemeny.KapcsolodoInverz.RagszamRovid
                                                        : string.Empty
                };
            }

            // The counter grows only after SzallitmanyTextKiszamitas has read it. Because it
            // starts at 1, the first fallback label of a group shows 1, the next shows 2, and so
            // on.
            if (pKuldemeny.VezerId > 0)
            {
                this._szallitmanyAdatok[pKuldemeny.VezerId].Szamlalo += 1;
            }

            return result;
        }

        /// <summary>
        /// Produces text only for shipments with a leader (VezerId &gt; 0) and a loaded shipment
        /// list. The position comes from the posting list when possible and from the running
        /// counter otherwise; the total comes from the group data. For a three-member group this
        /// gives, for example, "SZÁLLÍTMÁNY AB CDE FGHIJKLM 2/3", with "EXTRA " in front for extra
        /// shipments.
        /// </summary>
        private string SzallitmanyTextKiszamitas(Kuldemeny pKuldemeny)
        {
            string text = string.Empty;
            if (pKuldemeny.VezerId > 0 && pKuldemeny.Feladojegyzek != null && pKuldemeny.Feladojegyzek.Kuldemenyek != null)
            {
                // The position is taken among shipments that share this SzallitmanyId, while the
                // group lookup below is keyed by VezerId. IndexOf uses the list's equality
                // comparison and returns -1 when this instance is not in the list.
                int index = pKuldemeny.Feladojegyzek.Kuldemenyek.Where((Kuldemeny i) => i.SzallitmanyId == pKuldemeny.SzallitmanyId).ToList().IndexOf(pKuldemeny);
                if (index > -1)
                {
                    // Turns the zero-based list position into the 1-based number printed on the
                    // label.
                    index++;
                }
                else if (_szallitmanyAdatok != null)
                {
                    // Falls back to the group's running counter when the shipment is not in the
                    // filtered list.
                    index = _szallitmanyAdatok[pKuldemeny.VezerId].Szamlalo;
                }

                // When the lookup has not been built, the text stays empty even if a position was
                // found.
                if (_szallitmanyAdatok != null)
                {
                    text = string.Format("{0}SZÁLLÍTMÁNY {1} {2}/{3}", (pKuldemeny.IsExtra ? "EXTRA " : ""),
                                         _szallitmanyAdatok[pKuldemeny.VezerId].VezerAzon,
                                         index,
                                         _szallitmanyAdatok[pKuldemeny.VezerId].KuldemenyekSzama);
                }
            }

            return text;
        }

        /// <summary>
        /// With PDF output on, the file goes into a new subfolder named from the current time
        /// (yyyyMMdd_HHmmss) under the configured save path. Mentes runs before base printing, so
        /// the name is set before it is needed.
        /// </summary>
        public override void Nyomtatas(PrinterSettings ps)
        {
            if (_beallitasok.bPDFFajlKeszitese)
            {
                _fileName = string.Format("{0}\\{1}\\uzleti_csomag_cimiratok.pdf", _beallitasok.sCimiratMentesiUtvonal, DateTime.Now.ToString("yyyyMMdd_HHmmss"));
                Mentes();
            }
            base.Nyomtatas(ps);
        }

        /// <summary>
        /// The normal format uses A4 portrait with zero margins. The side-by-side roll format uses
        /// 593.024 by 297.931, and any other format 437 by 297.931, all with 0f as the third
        /// argument.
        /// </summary>
        protected override PageDimensions GetDefaultDimension()
        {
            PageDimensions result;
            if (this._beallitasok.sEtikettElhelyezkedese == NyomtatvanyFormatuma.Normal)
            {
                result = new PageDimensions(PageSize.ISO_A4, PageOrientation.Portrait)
                {
                    BottomMargin = 0f,
                    TopMargin = 0f,
                    LeftMargin = 0f,
                    RightMargin = 0f
                };
            }
            else if (this._beallitasok.sEtikettElhelyezkedese == NyomtatvanyFormatuma.TekercsEgymasMellett)
            {
                result = new PageDimensions(593.024f, 297.931f, 0f);
            }
            else
            {
                result = new PageDimensions(437f, 297.931f, 0f);
            }
            return result;
        }

        /// <summary>
        /// Creates one group for each shipment of type "CIMVEZ" in the posting list, skipping
        /// duplicate Ids. Members are the shipments whose nonzero VezerId equals the leader's Id,
        /// and each leader identifier needs at least 13 characters. A leader with no members still
        /// gets an entry with a count of 0.
        /// </summary>
        private void SetSzallitmanyAdatok(Feladojegyzek feladojegyzek)
        {
            _szallitmanyAdatok = new Dictionary<long, SzallitmanyAdat>();
            foreach (Kuldemeny vezer in feladojegyzek.Kuldemenyek.Where(k => k.DijTipus == "CIMVEZ"))
            {

                if (!_szallitmanyAdatok.ContainsKey(vezer.Id))
                {
                    var adat = new SzallitmanyAdat()
                        {
                            VezerAzon = vezer.Azonosito.Substring(0, 13).Insert(2, " ").Insert(6, " "),
                            KuldemenyekSzama =
                                    feladojegyzek.Kuldemenyek.Count(
                                        k => k.VezerId != 0 && k.VezerId == vezer.Id),
                            Szamlalo = 1
                        };
                    this._szallitmanyAdatok.Add(vezer.Id, adat);
                }
            }
        }
    }
}
