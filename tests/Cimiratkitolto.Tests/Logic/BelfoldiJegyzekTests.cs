/*
 * Drives the domestic posting-list and shipment logic in the order the screens call it, then reads
 * the results back from the store. JegyzekNyitas opens a list (regular or call-off) and needs
 * PartnerMentes for the sender; KuldemenyRogzites adds one shipment to that list and relies on
 * RagszamEllenorzes for the tracking-number check. These four helpers are internal static, so
 * other test classes reuse them in the same order. The tests assert fees, tracking numbers taken
 * from category 1, the remaining stock, refusals to close, and what happens once the number range
 * is used up.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Model;
using Xunit;

namespace Cimiratkitolto.Tests.Logic
{
    /// <summary>
    /// Domestic posting lists (C1, C2) and shipments (C3, C5), called as MainWindow's tiles,
    /// RogzitesTileViewModel, ucJegyzekNyitasViewModel (with MegallapodasSelector) and the shipment
    /// wizard (KuldemenyWizardModel, CimadatWizardStepViewModel, KuldemenyAdatStepViewModel) call the Logic.
    /// </summary>
    [Collection("Logic")]
    public class BelfoldiJegyzekTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test and calls Dispose after it, so each test gets
        /// its own TesztCeg. The class shares the "Logic" collection with the other Logic test
        /// classes, so these tests do not run in parallel with them.
        /// </summary>
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        /// <summary>MainWindow.RagszamEllenorzes's result: enough numbers and a range not yet expired.</summary>
        internal static bool RagszamEllenorzes(int szukseges, int kategoria)
        {
            var uow = new UnitOfWorkLocalDb();
            int mennyi = uow.Ragszamok.GetFelhasznalhatoRagszamok(kategoria);
            // Takes the latest Ervig across the category's history rows. With no rows,
            // FirstOrDefault yields default(DateTime), which is never later than now, so the check
            // fails.
            DateTime idoig = uow.Ragszamok.GetRagszamHistory(kategoria).OrderByDescending(e => e.Ervig).Select(e => e.Ervig).FirstOrDefault();
            // Both conditions must hold. For example, with 1 usable number and szukseges 2 the
            // result is false even if the range is still valid.
            return mennyi >= szukseges && idoig > DateTime.Now;
        }

        /// <summary>
        /// The tile click, RogzitesTileViewModel.BeforeShow and ucJegyzekNyitasViewModel: agreement
        /// and pick-up point chosen, sender saved, RogzitCommand; then the finish handler's
        /// LoadDalvorixJegyzek.
        /// </summary>
        internal static Feladojegyzek JegyzekNyitas(bool lehivasos)
        {
            var uow = new UnitOfWorkLocalDb();
            // Preconditions for opening: an agreement is active today, no list of this kind is
            // open yet, and at least one category-1 tracking number is usable.
            Assert.NotEmpty(uow.JegyzekRepo.ListAktivMegallapodasok(DateTime.Now));
            Assert.Null(uow.JegyzekRepo.GetNyitottFeladojegyzek(lehivasos));
            Assert.True(RagszamEllenorzes(1, 1));

            // The manager is a shared singleton, so its unit of work is reloaded before it is
            // asked whether a list of this kind is already open.
            FeladojegyzekManager.Instance.ReloadUow();
            Assert.Null(FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(lehivasos));
            var beauk = new BeallitasokManager();
            var jegyzek = new Feladojegyzek { Feladas = DateTime.Now, Allapot = FeladojegyzekAllapot.Nyitott, EfjStatus = EfjAllapot.Nincs, IsLehivasos = lehivasos, Nyitas = DateTime.Now };
            jegyzek.Entity.Szallitmanyok = new List<SzallitmanyEntity>();
            // The returned setting is discarded; the call only repeats what the opening screen
            // does.
            beauk.GetFeladojegyzekBeallitas(lehivasos);

            // MegallapodasSelector: the agreements of the day, one item per pick-up point.
            var megallapodas = jegyzek.ListAktivMegallapodasok(DateTime.Now).Single(m => !lehivasos || (m.IsLehivasIgenybeveheto && !m.IsPostaszolgalati));
            // The chosen agreement must offer exactly one pick-up point. Its name and postcode are
            // what C1 later reads back ("Posta 1", "1011").
            var felvevohely = megallapodas.Felvevohelyek.Single();
            jegyzek.FelvevoHelyIrsz = felvevohely.Irsz;
            jegyzek.FelvevoHelyMegnevezes = felvevohely.Nev;
            jegyzek.Megallapodas = megallapodas;
            // ValaszthatoSzamlaszamok: no account, cash on delivery allowed.
            Assert.True(megallapodas.IsKezpenzesUtanvetelEngedelyzve);
            jegyzek.UvKezMod = "UV_KP";
            jegyzek.Szamlaszam = string.Empty;

            // The sender is saved first so that its Id and the Id of its selected address exist
            // for the setting stored further down.
            var felado = PartnerMentes("Feladó Kft", "1011", "Budapest", "Fő", "utca", "1");
            jegyzek.SetPartner(felado);

            Assert.True(jegyzek.Megallapodas.VanDijAdat);
            jegyzek.Dijszamitas = "0";
            // Stores the chosen agreement for this list type, which C1 then reads back through
            // GetFeladojegyzekBeallitas.
            beauk.SaveFeladojegyzekBeallitas(new FeladojegyzekBeallitas { Akcio = 0, MegallapodasAzonosito = megallapodas.Azonosito, Felvevohely = felvevohely.Nev, Szamlaszam = "Készpénzes", PartnerId = felado.Id, CimId = felado.KivalasztottCim.Id }, lehivasos);
            // The list is persisted before it is reset and its Dalvorix list loaded; callers add
            // shipments to the object returned here.
            jegyzek.Save();
            jegyzek.Reset();
            jegyzek.LoadDalvorixJegyzek();
            return jegyzek;
        }

        /// <summary>ucPartnerAdatokViewModel.SavePartnerEsCimadat for a new partner and address.</summary>
        internal static Partner PartnerMentes(string nev, string irsz, string telepules, string kozterulet, string jelleg, string hazszam, string kezbMod = "HA")
        {
            var partner = new PartnerEntity { Nev = nev, Email = "", Telefonszam = "", PartnerKod = "", Fax = "", SzervezetNev = "", Ugyfeladat1 = "", Ugyfeladat2 = "" };
            var cim = new CimekEntity { Irsz = irsz, Telepules = telepules, KozteruletNev = kozterulet, Jelleg = jelleg, Hazszam = hazszam, KezbesitesiMod = kezbMod, Megnevezes = "", Megjegyzes = "" };
            var manager = new PartnerAdatokManager(false);
            // On brand-new partner and address entities, both "modified" flags must come back
            // false; otherwise the assertion stops the test before anything is saved. The last out
            // value is ignored.
            manager.ModositottPartnerVagyCimadat(partner, cim, out bool partnerModositva, out bool cimModositva, true, true, false, out _);
            Assert.False(partnerModositva || cimModositva);
            manager.SavePartnerEsCimadat(partner, cim, false, true, true, false);
            // KivalasztottCim is set so callers can read the address Id and KezbesitesiMod from
            // the returned partner.
            return new Partner(partner) { KivalasztottCim = cim };
        }

        [Fact]
        public void C1_BelfoldiJegyzekNyitas_NyitottJegyzekAMegallapodassalEsFeladoval()
        {
            JegyzekNyitas(false);

            var nyitott = FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(false);
            Assert.Equal(TesztCeg.Megallapodas, nyitott.Megallapodas.Azonosito);
            // Compares all four fields in a single tuple, so a failure shows every value at once.
            Assert.Equal(("Posta 1", "1011", "Feladó Kft", "UV_KP"), (nyitott.FelvevoHelyMegnevezes, nyitott.FelvevoHelyIrsz, nyitott.FeladoNev, nyitott.UvKezMod));
            Assert.Equal(TesztCeg.Megallapodas, new BeallitasokManager().GetFeladojegyzekBeallitas(false).MegallapodasAzonosito);
            // Opening a regular list must not leave a call-off list open.
            Assert.Null(FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(true));
        }

        /// <summary>
        /// The shipment wizard for a new item (KuldemenyWizardModel.InitWizard, the address step's
        /// SetCimadat, the data step's OnFinish): cheapest base service, tracking-number check, Mentes,
        /// then the list saved.
        /// </summary>
        internal static Kuldemeny KuldemenyRogzites(Feladojegyzek jegyzek, Partner cimzett, decimal tomeg, params string[] kulonszolgaltatasok)
        {
            // Passing a null entity asks for a new item rather than a modification.
            var kuldemeny = Kuldemeny.GetUjKuldemeny(jegyzek, null);
            kuldemeny.LoadDijszamitas(false, null, false, false);
            int import = 0;

            kuldemeny.ResetWizard();
            bool isUj = false;
            // SetPreCimadat returns an empty string on success and sets isUj by ref; that value is
            // then passed to SetCimadat.
            Assert.Equal("", kuldemeny.SetPreCimadat(cimzett, ref isUj));
            kuldemeny.SetCimadat(cimzett, isUj, cimzett.KivalasztottCim.KezbesitesiMod);
            // The first fee run uses a weight of 1, as the address step does. The real weight is
            // set only afterwards, before the second run.
            kuldemeny.Tomeg = 1;
            Assert.Equal("", kuldemeny.Dijszamitas(ref import, false));

            kuldemeny.Tomeg = tomeg;
            foreach (var k in kulonszolgaltatasok)
                kuldemeny.Kulonszolgaltatasok.Add(k);
            if (kulonszolgaltatasok.Contains("K_EKE"))
                kuldemeny.OrzesiIdo = "0"; // individual handling only without storage: the wizard's storage list, "0"
            kuldemeny.EmailStatusz = Kuldemeny.CimiratEmailStatus.Nincs;
            Assert.Equal("", kuldemeny.Dijszamitas(ref import, false));
            // The cheapest selectable base service is chosen by FizDij. First throws if no base
            // service is offered.
            var legolcsobb = kuldemeny.GetValasztahatoAlapszolgaltatasok().OrderBy(s => s.FizDij).First();
            Assert.True(RagszamEllenorzes(1, 1));
            // Mentes returns an empty string on success. The joint-delivery flag comes from the
            // saved basic settings.
            Assert.Equal("", kuldemeny.Mentes(new BeallitasokManager().GetAlapbeallitasok().SzallitmanyEgyuttesKezbesitese, legolcsobb.SzolgValtozat, 0, false, false));
            jegyzek.Save();
            // For an item handled as a shipment group that has no VezerId yet, the list's Dalvorix
            // list is reset and the whole list saved once more.
            if (kuldemeny.IsSzallitmanyKezelet && kuldemeny.VezerId == 0)
            {
                jegyzek.DalvorixJegyzek.Reset();
                jegyzek.Save();
            }
            return kuldemeny;
        }

        [Fact]
        public void C3_BelfoldiKuldemenyRogzitese_DijAzEgysegdijbolRagszamATartomanybol()
        {
            var jegyzek = JegyzekNyitas(false);
            var cimzett = PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2");

            KuldemenyRogzites(jegyzek, cimzett, 3000, "K_TER");

            // A fresh Feladojegyzek built from the Id reloads the items from the store rather than
            // reusing objects held in memory.
            var kuldemeny = new Feladojegyzek(jegyzek.Id).Kuldemenyek.Single();
            // With K_TER added, FizDij is 300 above the 2500 base fee. C2, which adds no extra
            // service, expects FizDij of exactly 2500.
            Assert.Equal((2500m, 2800m), (kuldemeny.AlapDij, kuldemeny.FizDij));
            // The first shipment takes 1000, and afterwards 99 category-1 numbers remain usable.
            Assert.Equal(1000, kuldemeny.Ragszam);
            Assert.Contains("K_TER", kuldemeny.Kulonszolgaltatasok);
            Assert.Equal(("Kiss Anna", "1011"), (kuldemeny.GetEntity().CimzettNev, kuldemeny.GetEntity().CimzettIrsz));
            Assert.Equal(99, new UnitOfWorkLocalDb().Ragszamok.GetFelhasznalhatoRagszamok(1));
        }

        [Fact]
        public void C2_LehivasosJegyzek_KulonNyitottJegyzekAKuldemenyLehivasos()
        {
            var jegyzek = JegyzekNyitas(true);
            KuldemenyRogzites(jegyzek, PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 3000);

            Assert.Null(FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(false));
            var nyitott = FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(true);
            var kuldemeny = new Feladojegyzek(nyitott.Id).Kuldemenyek.Single();
            // K_LEH was not requested (no extra services are passed), so it is added because the
            // item sits on a call-off list.
            Assert.Contains("K_LEH", kuldemeny.Kulonszolgaltatasok);
            Assert.Equal(2500m, kuldemeny.FizDij);
        }

        [Fact]
        public void Lezarhatosag_UresJegyzekEsNyomtatatlanCimiratNemZarhatoLe()
        {
            var jegyzek = JegyzekNyitas(false);
            // An empty list cannot be closed. IsLezarhato throws JegyzekZarasException, and its
            // Message carries the key JEGYZEK_LEZARAS_HIBA_1.
            Assert.Equal("JEGYZEK_LEZARAS_HIBA_1", Assert.Throws<Feladojegyzek.JegyzekZarasException>(() => new Feladojegyzek(jegyzek.Id).IsLezarhato()).Message);

            KuldemenyRogzites(jegyzek, PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 3000);
            // Once an item exists but its label is still unprinted, the refusal changes to
            // JEGYZEK_LEZARAS_HIBA_2.
            Assert.Equal("JEGYZEK_LEZARAS_HIBA_2", Assert.Throws<Feladojegyzek.JegyzekZarasException>(() => new Feladojegyzek(jegyzek.Id).IsLezarhato()).Message);
        }

        [Fact]
        public void Ragszamkeszlet_ElfogyottTartomanyNemNyitJegyzeketEsNemAdRagszamot()
        {
            var jegyzek = JegyzekNyitas(false);
            // Setting Utolso equal to Zaro for category 1 leaves no usable number in that range.
            TesztCeg.Sql(_ceg.Lokalis, "UPDATE Ragszamok SET Utolso = Zaro WHERE Kategoria = 1");

            Assert.False(RagszamEllenorzes(1, 1));
            var kuldemeny = Kuldemeny.GetUjKuldemeny(jegyzek, null);
            kuldemeny.LoadDijszamitas(false, null, false, false);
            var cimzett = PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2");
            bool isUj = false;
            kuldemeny.SetPreCimadat(cimzett, ref isUj);
            kuldemeny.SetCimadat(cimzett, isUj, "HA");
            kuldemeny.Tomeg = 3000;
            int import = 0;
            // The fee calculation still succeeds; only Mentes refuses, with a non-empty message.
            Assert.Equal("", kuldemeny.Dijszamitas(ref import, false));
            Assert.NotEqual("", kuldemeny.Mentes(true, kuldemeny.GetValasztahatoAlapszolgaltatasok().OrderBy(s => s.FizDij).First().SzolgValtozat, 0, false, false));
            // The refused save leaves the list without items.
            Assert.Empty(new Feladojegyzek(jegyzek.Id).Kuldemenyek);
        }

        [Fact]
        public void SzolgaltatasiParameter_AzErvenyesParameterVerziobolOlvasva()
        {
            // The label's per-item limits (CimiratManager) read the parameters through ListSzolgParam.
            using (var db = new UnitOfWorkLocalDb())
                Assert.Equal("40000", db.TorzsadatRepo.ListSzolgParam(DateTime.Now, "sulytol_kotelezo").Single(p => p.sSzolgId == "K_ENY").sParErtek);
        }
    }
}
