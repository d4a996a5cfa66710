using System;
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

        [Fact]
        public void C3_BelfoldiKuldemenyModositasa_UjTomegUjDij()
        {
            var cimzett = BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2");
            BelfoldiJegyzekTests.KuldemenyRogzites(BelfoldiJegyzekTests.JegyzekNyitas(false), cimzett, 800);
            var jegyzek = NyitottLista();
            var eredeti = jegyzek.Kuldemenyek.Single();
            Assert.Equal(1500m, eredeti.FizDij);

            // ModositasExecute → InitWizard(Modositas, entity): a clone, loaded for modification.
            var kuldemeny = Kuldemeny.GetUjKuldemeny(jegyzek, eredeti.GetEntity().Clone() as Cimiratkitolto.Model.KuldemenyEntity);
            kuldemeny.LoadDijszamitas(true, eredeti.GetEntity(), false, false);
            var partner = kuldemeny.GetPartner();
            bool isUj = false;
            kuldemeny.SetPreCimadat(partner, ref isUj);
            kuldemeny.SetCimadat(partner, isUj, partner.KivalasztottCim.KezbesitesiMod);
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
    }
}
