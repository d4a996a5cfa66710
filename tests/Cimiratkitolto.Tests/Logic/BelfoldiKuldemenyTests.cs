using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.Logic
{
    /// <summary>
    /// Domestic shipments on the open list (C3 modify, C5 copy, delete, discard), called as
    /// RogzitesTileViewModel (list reloaded on the tile), KuldemenyListaViewModel's commands and
    /// the wizard in Modositas mode (KuldemenyWizardModel.InitWizard, the address step, the data
    /// step's OnFinish) call the Logic.
    /// </summary>
    [Collection("Logic")]
    public class BelfoldiKuldemenyTests : IDisposable
    {
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        /// <summary>RogzitesTileViewModel.BeforeShow with a list already open: the list view's list.</summary>
        internal static Feladojegyzek NyitottLista(bool lehivasos = false)
        {
            FeladojegyzekManager.Instance.ReloadUow();
            var jegyzek = FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(lehivasos);
            jegyzek.LoadDalvorixJegyzek();
            return jegyzek;
        }

        /// <summary>InitWizard(Modositas, entity): a clone of the item, loaded for modification, its address step done.</summary>
        private static Kuldemeny Modositasra(Feladojegyzek jegyzek, Kuldemeny eredeti)
        {
            var kuldemeny = Kuldemeny.GetUjKuldemeny(jegyzek, eredeti.GetEntity().Clone() as Cimiratkitolto.Model.KuldemenyEntity);
            kuldemeny.LoadDijszamitas(true, eredeti.GetEntity(), false, false);
            var partner = kuldemeny.GetPartner();
            bool isUj = false;
            kuldemeny.SetPreCimadat(partner, ref isUj);
            kuldemeny.SetCimadat(partner, isUj, partner.KivalasztottCim.KezbesitesiMod);
            return kuldemeny;
        }

        [Fact]
        public void C3_BelfoldiKuldemenyModositasa_UjTomegUjDij()
        {
            var cimzett = BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2");
            BelfoldiJegyzekTests.KuldemenyRogzites(BelfoldiJegyzekTests.JegyzekNyitas(false), cimzett, 800);
            var jegyzek = NyitottLista();
            var eredeti = jegyzek.Kuldemenyek.Single();
            Assert.Equal(1500m, eredeti.FizDij);

            // ModositasExecute → InitWizard(Modositas, entity): a clone, loaded for modification.
            var kuldemeny = Modositasra(jegyzek, eredeti);
            kuldemeny.Tomeg = 4200;
            int import = 0;
            Assert.Equal("", kuldemeny.Dijszamitas(ref import, false));
            var legolcsobb = kuldemeny.GetValasztahatoAlapszolgaltatasok().OrderBy(s => s.FizDij).First();
            Assert.Equal("", kuldemeny.Mentes(new BeallitasokManager().GetAlapbeallitasok().SzallitmanyEgyuttesKezbesitese, legolcsobb.SzolgValtozat, 0, false, false));
            jegyzek.Save();

            var modositott = NyitottLista().Kuldemenyek.Single();
            Assert.Equal((4200m, 2500m, 1000), (modositott.Tomeg, modositott.FizDij, modositott.Ragszam));
            Assert.Equal(99, new UnitOfWorkLocalDb().Ragszamok.GetFelhasznalhatoRagszamok(1));
        }

        /// <summary>
        /// A printed single (per-piece priced) item saved again with joint delivery on, as the list
        /// import sets it when joint delivery is the default: nothing on the label changed, so the
        /// label stays printed and the item keeps its tracking number.
        /// </summary>
        [Fact]
        public void C3_NyomtatottDarabdijasKuldemenyEgyuttesKezbesitessel_NemKellUjCimirat()
        {
            var cimzett = BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2");
            BelfoldiJegyzekTests.KuldemenyRogzites(BelfoldiJegyzekTests.JegyzekNyitas(false), cimzett, 800);
            TesztCeg.Sql(_ceg.Lokalis, "UPDATE Kuldemenyek SET CimiratNyomtatasiStatusz = 1");
            var jegyzek = NyitottLista();
            var eredeti = jegyzek.Kuldemenyek.Single();
            Assert.Equal(("DARAB", false), (eredeti.DijTipus, eredeti.IsSzallitmanyKezelet));

            var kuldemeny = Modositasra(jegyzek, eredeti);
            kuldemeny.IsSzallitmanyKezelet = true;
            int import = 0;
            Assert.Equal("", kuldemeny.Dijszamitas(ref import, false));
            Assert.Equal("", kuldemeny.Mentes(true, kuldemeny.GetValasztahatoAlapszolgaltatasok().OrderBy(s => s.FizDij).First().SzolgValtozat, 0, false, false));
            jegyzek.Save();

            var mentett = NyitottLista().Kuldemenyek.Single();
            Assert.Equal(Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva, mentett.CimiratStatusz);
            Assert.Equal(1000, mentett.Ragszam);
            Assert.Equal(99, new UnitOfWorkLocalDb().Ragszamok.GetFelhasznalhatoRagszamok(1));
        }

        /// <summary>
        /// +inverse and +exchange package (PluszInverzCommand, PluszCsereCsomagCommand) on a recorded
        /// item, as the wizard runs them: InitWizard's return item, the address step's SetCimadat with
        /// its fee run, the data step's BeforeShow and KepernyoFrissit fee runs, then OnFinish.
        /// </summary>
        [Fact]
        public void C3_PluszInverzEsCsereCsomag_AlapszolgaltatasAMasodikDijszamitasUtanIs()
        {
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 3000);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Nagy Béla", "1011", "Budapest", "Fő", "utca", "3"), 3000);

            foreach (var (ragszam, csere) in new[] { (1000, false), (1001, true) })
            {
                jegyzek = NyitottLista();
                var szulo = jegyzek.Kuldemenyek.Single(k => k.Ragszam == ragszam).GetEntity();
                var kuldemeny = Kuldemeny.GetUjKuldemeny(jegyzek, new Cimiratkitolto.Model.KuldemenyEntity
                {
                    CimzettNev = szulo.CimzettNev, CimzettIrsz = szulo.CimzettIrsz, CimzettTelepules = szulo.CimzettTelepules, CimzettKozterulet = szulo.CimzettKozterulet,
                    CimzettKozteruletJelleg = szulo.CimzettKozteruletJelleg, CimzettHazszam = szulo.CimzettHazszam, CimzettPartnerKod = szulo.CimzettPartnerKod,
                    KezbHely = csere ? szulo.KezbHely : "HA", IsInverz = true, IsCsereInverz = csere
                });
                kuldemeny.LoadDijszamitas(false, szulo, !csere, csere);
                int import = 0;

                var partner = kuldemeny.GetPartner();
                kuldemeny.ResetWizard();
                bool isUj = false;
                Assert.Equal("", kuldemeny.SetPreCimadat(partner, ref isUj));
                kuldemeny.SetCimadat(partner, isUj, partner.KivalasztottCim.KezbesitesiMod);
                Assert.Equal("", kuldemeny.Dijszamitas(ref import, false));

                // The data step's KepernyoFrissit (SetEngedelyezettEsOrokoltKulonszolgaltatasok): the implied set, then the item's own again.
                var sajat = kuldemeny.Kulonszolgaltatasok;
                kuldemeny.Kulonszolgaltatasok = new HashSet<string> { "K_INV", "K_ORZ" };
                Assert.Equal("", kuldemeny.Dijszamitas(ref import, false));
                kuldemeny.Kulonszolgaltatasok = sajat;
                Assert.Equal("", kuldemeny.Dijszamitas(ref import, false));

                var alapszolgaltatas = kuldemeny.GetValasztahatoAlapszolgaltatasok().OrderBy(s => s.FizDij).FirstOrDefault();
                Assert.Equal("V_UZL_3", alapszolgaltatas?.SzolgValtozat);
                Assert.Equal("", kuldemeny.Mentes(true, alapszolgaltatas.SzolgValtozat, 0, false, false));
                jegyzek.Save();
            }

            var kuldemenyek = NyitottLista().Kuldemenyek;
            Assert.Equal(new[] { "1000 False True", "1000 True False", "1001 False True", "1001 True False" }, kuldemenyek.Select(k => $"{k.Ragszam} {k.IsInverz} {k.HasInverz}").OrderBy(k => k));
            Assert.Contains("K_CSE", kuldemenyek.Single(k => k.Ragszam == 1001 && !k.IsInverz).Kulonszolgaltatasok);
            Assert.Contains("K_CSA", kuldemenyek.Single(k => k.Ragszam == 1001 && k.IsInverz).Kulonszolgaltatasok);
        }

        [Fact]
        public void C5_MasolasTorlesEldobas()
        {
            var cimzett = BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2");
            BelfoldiJegyzekTests.KuldemenyRogzites(BelfoldiJegyzekTests.JegyzekNyitas(false), cimzett, 3000);
            var jegyzek = NyitottLista();

            // MasolasExecute: two copies of the selected shipment.
            Assert.True(BelfoldiJegyzekTests.RagszamEllenorzes(2, 1));
            Assert.True(string.IsNullOrEmpty(KuldemenyMasolasManager.Masolas(jegyzek, jegyzek.Kuldemenyek.Single(), 2, new BeallitasokManager().GetAlapbeallitasok().SzallitmanyEgyuttesKezbesitese, true, msg => false)));
            jegyzek.LoadKuldemenyek();
            Assert.Equal(new[] { 1000, 1001, 1002 }, jegyzek.Kuldemenyek.Select(k => k.Ragszam).OrderBy(r => r));
            Assert.All(jegyzek.Kuldemenyek, k => Assert.Equal((2500m, "Kiss Anna"), (k.FizDij, k.CimzettNev)));

            // TorlesExecute: the selected ones, taken again from the reloaded list.
            jegyzek.LoadKuldemenyek();
            jegyzek.Delete(jegyzek.Kuldemenyek.Where(k => k.Ragszam == 1001).ToList());
            jegyzek.LoadKuldemenyek();
            Assert.Equal(new[] { 1000, 1002 }, jegyzek.Kuldemenyek.Select(k => k.Ragszam).OrderBy(r => r));

            // JegyzekEldobas.
            jegyzek.LoadKuldemenyek();
            FeladojegyzekManager.Instance.Eldob(jegyzek);
            FeladojegyzekManager.Instance.ReloadUow();
            Assert.Null(FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(false));
            Assert.Equal(0L, TesztCeg.Sql(_ceg.Lokalis, "SELECT COUNT(*) FROM Kuldemenyek"));
        }

        /// <summary>MasolasExecute when the tracking-number range has run out: the copy reports it and stores nothing.</summary>
        [Fact]
        public void C5_MasolasElfogyottRagszamkeszlettel_HibatAdEsNemMent()
        {
            var cimzett = BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2");
            BelfoldiJegyzekTests.KuldemenyRogzites(BelfoldiJegyzekTests.JegyzekNyitas(false), cimzett, 3000);
            TesztCeg.Sql(_ceg.Lokalis, "UPDATE Ragszamok SET Utolso = Zaro WHERE Kategoria = 1");
            var jegyzek = NyitottLista();

            Assert.False(string.IsNullOrEmpty(KuldemenyMasolasManager.Masolas(jegyzek, jegyzek.Kuldemenyek.Single(), 2, new BeallitasokManager().GetAlapbeallitasok().SzallitmanyEgyuttesKezbesitese, true, msg => false)));
            Assert.Equal(new[] { 1000 }, NyitottLista().Kuldemenyek.Select(k => k.Ragszam));
        }
    }
}
