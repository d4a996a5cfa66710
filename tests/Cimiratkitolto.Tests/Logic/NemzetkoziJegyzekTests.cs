/*
 * Drives the international posting-list and shipment logic as the international screens call it,
 * then reloads and checks what was stored. JegyzekNyitas opens a list on the single "anywhere"
 * agreement, using the domestic PartnerMentes for the sender. KuldemenyAdatokkal walks the wizard
 * up to its final fee run, and KuldemenyVarazslo adds Mentes, the list save and a reload on top of
 * it. NyitottLista fetches the open list again after each step. The tests check fees, tracking
 * numbers from category 2, customs lines and documents surviving a modification, label and list
 * PDFs with closing, a country dropped from master data, and a used-up number range.
 */
using System;
using System.IO;
using System.Linq;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Cimirat.Nemzetkozi;
using Cimiratkitolto.Logic.Nyomtatvanyok;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nemzetkozi;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Xunit;

namespace Cimiratkitolto.Tests.Logic
{
    /// <summary>
    /// International posting lists (C1) and shipments (C4), called as NemzetkoziRogzitesTileViewModel,
    /// ucNemzetkoziJegyzekNyitasViewModel (with NemzetkoziMegallapodasSelector) and the international
    /// shipment wizard (NemzetkoziKuldemenyWizardModel, NemzetkoziCimadatWizardStepViewModel,
    /// NemzetkoziKuldemenyAdatStepViewModel with its customs-line and document lists) call the Logic.
    /// </summary>
    [Collection("Logic")]
    public class NemzetkoziJegyzekTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance per test and calls Dispose afterwards, so each test works
        /// with its own TesztCeg and its Mappa, Lokalis and Global.
        /// </summary>
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        /// <summary>
        /// The tile's BeforeShow (no open list), ucNemzetkoziJegyzekNyitasViewModel's constructor and
        /// RogzitCommand, then the finish handler's LoadDalvorixJegyzek.
        /// </summary>
        internal static NemzetkoziFeladojegyzek JegyzekNyitas()
        {
            NemzetkoziFeladojegyzekManager.Instance.ReloadUow();
            // Opening requires that no international list is open yet; the shared manager is
            // reloaded first so it answers from a fresh unit of work.
            Assert.Null(NemzetkoziFeladojegyzekManager.Instance.GetNyitottFeladojegyzek(false));
            var bm = new BeallitasokManager();
            var jegyzek = new NemzetkoziFeladojegyzek { Feladas = DateTime.Now, Allapot = FeladojegyzekAllapot.Nyitott, EfjStatus = EfjAllapot.Nincs, IsLehivasos = false, Nyitas = DateTime.Now };
            // The returned setting is discarded; the call only mirrors the opening screen.
            bm.GetFeladojegyzekBeallitas(false);

            // NemzetkoziMegallapodasSelector: an "anywhere" agreement is one item without a pick-up point.
            var megallapodas = jegyzek.ListAktivMegallapodasok(DateTime.Now).Single();
            // The foreign-taxpayer flag is copied from the current user onto the agreement.
            // NyitottLista repeats this on every freshly loaded list.
            megallapodas.IsKulfoldiAdoalany = FelhasznaloEntity.AktualisFelhasznalo.KulfoldiAdoAlany;
            Assert.True(megallapodas.IsBarholFelveheto);
            // The "anywhere" agreement has no real pick-up point, so postcode "0000" and the
            // localized BARHOL_FELVEHETO label are used instead. C1 checks the "0000".
            jegyzek.FelvevoHelyIrsz = "0000";
            jegyzek.FelvevoHelyMegnevezes = Lokalizacio.Instance.GetUIString("BARHOL_FELVEHETO");
            jegyzek.Megallapodas = megallapodas;
            // ValaszthatoSzamlaszamok: its first item (an empty account) is taken.
            jegyzek.UvKezMod = "UV_AT";
            // The account is taken from a freshly constructed entity, matching the selector's
            // first item.
            jegyzek.Szamlaszam = new SzamlaszamEntity().Szamlaszam;
            var felado = BelfoldiJegyzekTests.PartnerMentes("Feladó Kft", "1011", "Budapest", "Fő", "utca", "1");
            jegyzek.SetPartner(felado);

            Assert.True(jegyzek.Megallapodas.VanDijAdat);
            // The stored setting has an empty pick-up point and account, and false selects the
            // regular (non-call-off) slot.
            bm.SaveFeladojegyzekBeallitas(new FeladojegyzekBeallitas { Akcio = 0, MegallapodasAzonosito = megallapodas.Azonosito, Felvevohely = "", Szamlaszam = string.Empty, PartnerId = felado.Id, CimId = felado.KivalasztottCim.Id }, false);
            // The list is saved before it is reset and its Dalvorix list loaded, as the finish
            // handler does.
            jegyzek.Save();
            jegyzek.Reset();
            jegyzek.LoadDalvorixJegyzek();
            return jegyzek;
        }

        /// <summary>NemzetkoziRogzitesTileViewModel.BeforeShow with a list already open: the list view's list.</summary>
        internal static NemzetkoziFeladojegyzek NyitottLista()
        {
            NemzetkoziFeladojegyzekManager.Instance.ReloadUow();
            var jegyzek = NemzetkoziFeladojegyzekManager.Instance.GetNyitottFeladojegyzek(false);
            // A reloaded list does not carry the flag set at opening, so it is applied again
            // before the Dalvorix list is loaded.
            jegyzek.Megallapodas.IsKulfoldiAdoalany = FelhasznaloEntity.AktualisFelhasznalo.KulfoldiAdoAlany;
            jegyzek.LoadDalvorixJegyzek();
            return jegyzek;
        }

        /// <summary>ucNemzetkoziPartnerAdatokViewModel.SavePartnerEsCimadat for a new recipient.</summary>
        internal static NemzetkoziPartner PartnerMentes(string nev, string orszag, string irsz, string telepules, string cim)
        {
            var partner = new NemzetkoziPartnerEntity { Nev = nev, Email = "", Telefonszam = "", PartnerKod = "", Fax = "", SzervezetNev = "", Ugyfeladat1 = "", Ugyfeladat2 = "" };
            var cimek = new NemzetkoziCimekEntity { OrszagKod = orszag, Irsz = irsz, Telepules = telepules, Cim = cim, KezbesitesiMod = "HA", Megnevezes = "", Megjegyzes = "" };
            var manager = new NemzetkoziPartnerAdatokManager(false);
            // Both "modified" flags must be false for a brand-new recipient; otherwise the test
            // stops before saving.
            manager.ModositottPartnerVagyCimadat(partner, cimek, out bool partnerModositva, out bool cimModositva, true, true, false, out _);
            Assert.False(partnerModositva || cimModositva);
            manager.SavePartnerEsCimadat(partner, cimek, false, true, true, false);
            // KivalasztottCim is set so the wizard helpers can read OrszagKod from it.
            return new NemzetkoziPartner(partner) { KivalasztottCim = cimek };
        }

        [Fact]
        public void C1_NemzetkoziJegyzekNyitas_NyitottJegyzekAMegallapodassalEsFeladoval()
        {
            JegyzekNyitas();

            NemzetkoziFeladojegyzekManager.Instance.ReloadUow();
            var nyitott = NemzetkoziFeladojegyzekManager.Instance.GetNyitottFeladojegyzek(false);
            Assert.Equal((TesztCeg.NemzetkoziMegallapodas, "0000", "Feladó Kft", "UV_AT"), (nyitott.Megallapodas.Azonosito, nyitott.FelvevoHelyIrsz, nyitott.FeladoNev, nyitott.UvKezMod));
            // An international list is kept apart from domestic ones: the domestic manager still
            // reports no open regular list.
            Assert.Null(FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(false));
        }

        /// <summary>
        /// The wizard for a new item or a modification: InitWizard, the address step (SetCimadat,
        /// country, base service on WizardOnNext), the data step (weight, customs lines, documents)
        /// and its OnFinish (fee, Mentes with the two lists, the list saved and reloaded).
        /// </summary>
        internal static NemzetkoziKuldemeny KuldemenyVarazslo(NemzetkoziFeladojegyzek jegyzek, NemzetkoziPartner cimzett, decimal tomeg, NemzetkoziKuldemenyEntity modositando = null)
        {
            var kuldemeny = KuldemenyAdatokkal(jegyzek, cimzett, tomeg, modositando);
            // International items take tracking numbers from category 2, so that range must have
            // at least one usable number.
            Assert.True(BelfoldiJegyzekTests.RagszamEllenorzes(1, 2));
            // Mentes receives list copies of the item's customs lines and documents. An empty
            // result means the item was stored.
            Assert.Equal("", kuldemeny.Mentes(kuldemeny.NemzetkoziKuldemenyVamadatok.ToList(), kuldemeny.NemzetkoziKuldemenyDokumentumok.ToList(), 0, false, false));
            jegyzek.Save();
            // The list's items are reloaded after saving, so a later modification starts from
            // stored data.
            jegyzek.NemzetkoziJegyzek.ReloadKuldemenyek();
            return kuldemeny;
        }

        /// <summary>The wizard's steps up to OnFinish's fee, without Mentes.</summary>
        private static NemzetkoziKuldemeny KuldemenyAdatokkal(NemzetkoziFeladojegyzek jegyzek, NemzetkoziPartner cimzett, decimal tomeg, NemzetkoziKuldemenyEntity modositando = null)
        {
            // For a modification the stored entity is cloned, so the wizard edits a copy. For a
            // new item the null-conditional passes null.
            var kuldemeny = NemzetkoziKuldemeny.GetUjKuldemeny(jegyzek, (NemzetkoziKuldemenyEntity)modositando?.Clone());
            // The first argument tells the fee loader whether this is a modification of
            // modositando.
            kuldemeny.LoadDijszamitas(modositando != null, modositando, false);
            int import = 0;

            kuldemeny.SetCimadat(cimzett, "HA");
            // A new item starts at weight 0, which is raised to 1 for the address step's fee run
            // and then put back. A modified item keeps its stored weight through this run, for
            // example 800.
            decimal eredetiTomeg = kuldemeny.Tomeg;
            if (eredetiTomeg == 0)
                kuldemeny.Tomeg = 1;
            Assert.Equal("", kuldemeny.Dijszamitas(ref import, false));
            kuldemeny.Tomeg = eredetiTomeg;
            // First throws unless the recipient's country offers the A_121_CSG base service.
            var alapszolgaltatas = kuldemeny.GetValasztahatoAlapszolgaltatasok(cimzett.KivalasztottCim.OrszagKod).First(a => a.sSzolgId == "A_121_CSG");
            kuldemeny.Tipus = alapszolgaltatas.sSzolgId;
            // The base service's shipment type is applied after Tipus, as the address step's
            // WizardOnNext does.
            kuldemeny.SetKuldemenyTipus(alapszolgaltatas.kuldTipus);

            kuldemeny.Tomeg = tomeg;
            // Only a new item gets a customs line and a document. A modification keeps its stored
            // ones, which is why C4 expects still a single customs line afterwards.
            if (modositando == null)
            {
                kuldemeny.KuldemenyKategoria = 31;
                kuldemeny.Valutanem = "EUR";
                kuldemeny.NemzetkoziKuldemenyVamadatok.Add(new NemzetkoziKuldemenyVamadat(new NemzetkoziKuldemenyVamadatEntity { AruMegnevezes = "Könyv", AruMennyiseg = 2, AruMennyisegEgysege = "db", AruErtek = 40, VamTarifakod = "490199", SzarmazasiOrszag = "HU", NettoTomegMennyisegiEgyseg = 1.5m }));
                kuldemeny.NemzetkoziKuldemenyDokumentumok.Add(new NemzetkoziKuldemenyDokumentum(new NemzetkoziKuldemenyDokumentumEntity { DokumentumTipus = 380, DokumentumAzonositoSzam = "SZ-2024/1", NyomtatvanySzam = "" }));
                // The declared customs value equals the single line's AruErtek of 40.
                kuldemeny.Vamertek = 40;
            }
            // This final fee run uses the real weight and the customs data, as the data step's
            // OnFinish does.
            Assert.Equal("", kuldemeny.Dijszamitas(ref import, false));
            return kuldemeny;
        }

        [Fact]
        public void C4_NemzetkoziKuldemenyRogziteseEsModositasa_DijAN1TarifabolRagszamAKettesKategoriabol()
        {
            var jegyzek = JegyzekNyitas();
            var cimzett = PartnerMentes("John Smith", "RS", "11000", "Beograd", "Knez Mihailova 1");

            KuldemenyVarazslo(jegyzek, cimzett, 800);

            var lista = NyitottLista();
            var kuldemeny = lista.Kuldemenyek.Single();
            // The first category-2 tracking number is 5000, and an 800 weight gives a FizDij of
            // 9000.
            Assert.Equal((9000m, 5000, "John Smith", "RS"), (kuldemeny.FizDij, kuldemeny.Ragszam, kuldemeny.GetEntity().CimzettNev, kuldemeny.GetEntity().CimzettOrszag));
            Assert.Equal(("Könyv", 40m), (kuldemeny.GetEntity().Vamadatok.Single().AruMegnevezes, kuldemeny.GetEntity().Vamadatok.Single().AruErtek));
            Assert.Equal("SZ-2024/1", kuldemeny.GetEntity().Dokumentumok.Single().DokumentumAzonositoSzam);
            // One number was taken from category 2, leaving 9 usable.
            Assert.Equal(9, new UnitOfWorkLocalDb().Ragszamok.GetFelhasznalhatoRagszamok(2));

            // ModositasExecute: the same item, heavier.
            KuldemenyVarazslo(lista, kuldemeny.GetPartner(), 3000, kuldemeny.GetEntity());

            var modositott = NyitottLista().Kuldemenyek.Single();
            Assert.Equal((12000m, 3000m, 5000), (modositott.FizDij, modositott.Tomeg, modositott.Ragszam));
            // Saving the modification must not duplicate the customs line.
            Assert.Single(modositott.GetEntity().Vamadatok);

            // The data step's customs value rule gets the value as the step shows it, with a point,
            // also on a machine whose culture uses a decimal comma.
            var kultura = System.Threading.Thread.CurrentThread.CurrentCulture;
            // hu-HU uses a decimal comma, so the "40.5" text below checks that the rule parses a
            // point-separated value regardless of culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("hu-HU");
            try
            {
                var vamadatok = new System.Collections.ObjectModel.ObservableCollection<NemzetkoziKuldemenyVamadat> { new NemzetkoziKuldemenyVamadat(new NemzetkoziKuldemenyVamadatEntity { AruErtek = 40.5m }) };
                // An empty result means the declared value "40.5" matched the line's AruErtek of
                // 40.5.
                Assert.Equal("", NemzetkoziKuldemeny.VamertekEllenorzes(modositott, "40.5", vamadatok, false));
            }
            finally
            {
                // The thread's culture is restored even if the assertion throws, so later tests on
                // the same thread do not run under hu-HU.
                System.Threading.Thread.CurrentThread.CurrentCulture = kultura;
            }
        }
            /// <summary>
        /// NemzetkoziKuldemenyListaViewModel: PDFWorker (NemzetkoziCimiratManager.PDFKeszites), then the
        /// close command (IsLezarhato, Lezar) and JegyzekNyomtatasa(toPDF) with NemzetkoziJegyzekNyomtatvanyManager.
        /// </summary>
        [Fact]
        public void C6_C8_NemzetkoziCimiratPdfEsLezaras()
        {
            KuldemenyVarazslo(JegyzekNyitas(), PartnerMentes("John Smith", "RS", "11000", "Beograd", "Knez Mihailova 1"), 800);
            var jegyzek = NyitottLista();
            var kuldemenyek = jegyzek.Kuldemenyek.ToList();

            string mappa = Path.Combine(_ceg.Mappa, "cimiratok");
            // Labels are written under a timestamp-named folder inside mappa; the path is built
            // with backslashes.
            new NemzetkoziCimiratManager(new QrKodManager(null)).PDFKeszites(string.Format("{0}\\{1}", mappa, DateTime.Now.ToString("yyyyMMdd_HHmmss")), FelhasznaloEntity.AktualisFelhasznalo.Azonosito, kuldemenyek);
            // Each item is marked printed and the list saved before the close check runs.
            foreach (var k in kuldemenyek)
                k.CimiratStatusz = NemzetkoziKuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
            jegyzek.Save();
            // Single throws unless exactly one label PDF was produced anywhere under the folder.
            string cimirat = NyomtatasTests.PdfSzoveg(Directory.GetFiles(mappa, "*.pdf", SearchOption.AllDirectories).Single());
            Assert.Contains("John Smith", cimirat);
            // Spaces are stripped from the extracted text, so the identifier still matches if the
            // text comes out spaced.
            Assert.Contains(kuldemenyek[0].Azonosito, cimirat.Replace(" ", ""));

            Assert.True(jegyzek.IsLezarhato());
            jegyzek.Lezar();
            var man = new NemzetkoziJegyzekNyomtatvanyManager { Felado = jegyzek.FeladoNev, FelvevoPostahelyNev = jegyzek.FelvevoHelyMegnevezes,
                FeladoTeljesCim = string.Format("{0} {1} {2}", jegyzek.FeladoIranyitoszam, jegyzek.FeladoTelepules, jegyzek.FeladoTeljeKozelebbiCim) };
            // Zaras is read through .Value, so it must already have been set by Lezar just above.
            man.Idoszak = string.Format("{0} - {1}", jegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"), jegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm"));
            man.MegallapodasAzonosito = jegyzek.Megallapodas.Azonosito;
            man.VevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;
            man.Datum = jegyzek.Feladas.ToString("yyyy.MM.dd");
            // Inverse items are left out of the printed list.
            man.Setkuldemenyek(jegyzek.Kuldemenyek.Where(k => !k.IsInverz).ToList());
            // The path is built with backslashes; the reading code swaps them for the platform
            // separator.
            string fajl = string.Format("{0}\\{1}\\Nemzetközi_Jegyzék_{2}.pdf", _ceg.Mappa, DateTime.Now.ToString("yyyyMMdd_HHmmss"), jegyzek.Id);
            man.MentesEgyPdfbe(fajl);

            NemzetkoziFeladojegyzekManager.Instance.ReloadUow();
            Assert.Null(NemzetkoziFeladojegyzekManager.Instance.GetNyitottFeladojegyzek(false));
            // After closing, no list is open any more, and the closed-list query reports this list
            // as Lezart.
            Assert.Equal(FeladojegyzekAllapot.Lezart, NemzetkoziFeladojegyzekManager.Instance.GetLezartJegyzekek().Single(j => j.Id == jegyzek.Id).Allapot);
            string lista = NyomtatasTests.PdfSzoveg(fajl.Replace('\\', Path.DirectorySeparatorChar));
            Assert.Contains("John Smith", lista);
            // The list PDF shows the 9000 fee of the single 800-weight item.
            Assert.Contains("9000", lista);
        }

        /// <summary>
        /// PDFWorker for a shipment whose country a later master-data load dropped from the country list: the label
        /// is made, with the country code as given.
        /// </summary>
        [Fact]
        public void C6_NemzetkoziCimiratPdf_AzOrszagListabolHianyzoOrszaggal()
        {
            KuldemenyVarazslo(JegyzekNyitas(), PartnerMentes("John Smith", "RS", "11000", "Beograd", "Knez Mihailova 1"), 800);
            var kuldemenyek = NyitottLista().Kuldemenyek.ToList();
            // The recipient's country is removed from the global country table only after the item
            // was recorded.
            TesztCeg.Sql(_ceg.Global, "DELETE FROM Orszagok WHERE sOrszId = 'RS'");

            string mappa = Path.Combine(_ceg.Mappa, "cimiratok");
            new NemzetkoziCimiratManager(new QrKodManager(null)).PDFKeszites(string.Format("{0}\\{1}", mappa, DateTime.Now.ToString("yyyyMMdd_HHmmss")), FelhasznaloEntity.AktualisFelhasznalo.Azonosito, kuldemenyek);
            string fajl = Directory.GetFiles(mappa, "*.pdf", SearchOption.AllDirectories).Single();
            string cimirat = NyomtatasTests.PdfSzoveg(fajl);
            Assert.Contains("John Smith", cimirat);
            // The label still shows the stored country code even though the country list no longer
            // has it.
            Assert.Contains("RS", cimirat);
        }

        /// <summary>
        /// The list view's copy (NemzetkoziKuldemenyMasolasManager.Masolas) of a shipment whose country a later
        /// master-data load dropped from the country list: the copy is refused with the wizard's message, nothing is added.
        /// </summary>
        [Fact]
        public void C5_NemzetkoziKuldemenyMasolasa_AzOrszagListabolHianyzoOrszaggal()
        {
            KuldemenyVarazslo(JegyzekNyitas(), PartnerMentes("John Smith", "RS", "11000", "Beograd", "Knez Mihailova 1"), 800);
            TesztCeg.Sql(_ceg.Global, "DELETE FROM Orszagok WHERE sOrszId = 'RS'");
            var jegyzek = NyitottLista();

            // The copy is refused with the message "Ismeretlen ország" for the missing country.
            Assert.Equal("Ismeretlen ország", NemzetkoziKuldemenyMasolasManager.Masolas(jegyzek, jegyzek.Kuldemenyek.Single(), 1, true));
            // A refused copy adds nothing, so the list still holds only the original item.
            Assert.Single(NyitottLista().Kuldemenyek);
        }

        /// <summary>
        /// The wizard's OnFinish (Mentes) when the tracking-number range of category 2 is used up: the save is refused
        /// with a message and no shipment is stored.
        /// </summary>
        [Fact]
        public void C4_NemzetkoziKuldemenyMentese_ElfogyottRagszamtartomannyal()
        {
            var jegyzek = JegyzekNyitas();
            // Setting Utolso to Zaro empties the category-2 range before any international item is
            // recorded.
            TesztCeg.Sql(_ceg.Lokalis, "UPDATE Ragszamok SET Utolso = Zaro WHERE Kategoria = 2");
            var cimzett = PartnerMentes("John Smith", "RS", "11000", "Beograd", "Knez Mihailova 1");

            Assert.False(BelfoldiJegyzekTests.RagszamEllenorzes(1, 2));
            // The wizard steps and fee runs still succeed; only the save is expected to fail.
            var kuldemeny = KuldemenyAdatokkal(jegyzek, cimzett, 800);
            Assert.NotEqual("", kuldemeny.Mentes(kuldemeny.NemzetkoziKuldemenyVamadatok.ToList(), kuldemeny.NemzetkoziKuldemenyDokumentumok.ToList(), 0, false, false));
            // The refused Mentes leaves the reloaded list without items.
            Assert.Empty(NyitottLista().Kuldemenyek);
        }
    }
}
