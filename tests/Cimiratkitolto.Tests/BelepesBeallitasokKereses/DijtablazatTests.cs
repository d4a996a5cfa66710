using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using ClsStr1;
using Xunit;

namespace Cimiratkitolto.Tests.BelepesBeallitasokKereses
{
    /// <summary>
    /// F1: Dijlekerdezes1ViewModel / NemzetkoziDijlekerdezesViewModel list the agreements of the chosen date, wrap
    /// each with that date, and SaveExecute opens the table when VanDijAdat; the table view models read the fee tables.
    /// </summary>
    [Collection("Logic")]
    public class DijtablazatTests : IDisposable
    {
        private readonly TesztCeg _ceg = new TesztCeg();
        private static readonly DateTime Uj = DateTime.Today.AddDays(30);

        public DijtablazatTests()
        {
            // A new fee version from 30 days on, as a later customer file brings it: home delivery (HA) for
            // the business parcel, zone C1 for the international parcel.
            using (var lokalis = new UnitOfWorkLocalDb())
            {
                var adat = new IrasvedettAdatEntity { FajlNev = "uj.ugyfelfajl", BetoltesDatuma = DateTime.Now, EloallitasDatuma = DateTime.Now, LetoltesDatuma = DateTime.Now, TorzsadatVerziok = new List<TorzsadatVerziokEntity>() };
                foreach (var (azon, dij) in new[] { (TesztCeg.Megallapodas, new sclsAlapszolgDij { sSzolg = "A_175_UZL", sKezbHely = "HA", sSulyhatarok = "2000,10000", sDijak = "1800,3100", sMegallFuggo = "0,0" }),
                                                    (TesztCeg.NemzetkoziMegallapodas, new sclsAlapszolgDij { sSzolg = "A_121_CSG", sVszlt = "C1", sSulyhatarok = "2000,30000", sDijak = "9500,21000", sMegallFuggo = "" }) })
                {
                    var verzio = new TorzsadatVerziokEntity { Torzs = "AlapszolgDij", Tipus = (int)TorzsadatVerzioTipus.AlapszolgDij, MegallAzon = azon, ErvTol = Uj, ErvIg = DateTime.Today.AddYears(1) };
                    verzio.AlapszolgDijak = new List<sclsAlapszolgDij> { dij };
                    adat.TorzsadatVerziok.Add(verzio);
                }
                lokalis.IrasvedettAdatRepo.AddIrasvedettAdatToLocal(adat);
                lokalis.Commit();
            }
        }

        public void Dispose() => _ceg.Dispose();

        /// <summary>Dijlekerdezes1ViewModel.UpdateMegallapodasLista for the date; the single agreement is auto-selected.</summary>
        private static Megallapodas Belfoldi(DateTime datum)
        {
            var repo = new UnitOfWorkLocalDb().JegyzekRepo;
            return repo.ListAktivMegallapodasok(datum).Select(m => new Megallapodas(m, datum) { Repo = repo }).Single();
        }

        private static NemzetkoziMegallapodas Nemzetkozi(DateTime datum)
        {
            var repo = new UnitOfWorkLocalDb().NemzetkoziJegyzekRepo;
            return repo.ListAktivMegallapodasok(datum).Select(m => new NemzetkoziMegallapodas(m, datum) { Repo = repo }).Single();
        }

        /// <summary>DijtablazatWindowViewModel.GetUcsCsomagAlapDij: "limit kg-ig" rows with "fee Ft" of the HA fee record.</summary>
        private static string[] UcsHaSorok(Megallapodas m)
        {
            var dij = m.AlapszolgDijak.Where(d => d.sKezbHely == "HA" && d.sSzolg == "A_175_UZL").FirstOrDefault();
            return dij == null ? new string[0] : dij.sSulyhatarok.Split(',').Select((s, i) => $"{Convert.ToInt32(s) / 1000}: {dij.sDijak.Split(',')[i]} Ft").ToArray();
        }

        [Fact]
        public void F1_BelfoldiDijtablazat_ANapraErvenyesDijak()
        {
            var m = Belfoldi(Uj);
            Assert.True(m.VanDijAdat);
            Assert.Equal(TesztCeg.Megallapodas, m.Azonosito);
            Assert.Equal(new[] { "2: 1800 Ft", "10: 3100 Ft" }, UcsHaSorok(m));
            // Only the base fees changed: the extra-service fees are still the agreement's first version.
            Assert.Contains(m.KulonszolgDijak, k => k.sSzolg == "K_TER");
            Assert.Equal("Posta 1", m.Felvevohelyek.Single().Nev);
        }

        [Fact]
        public void F1_BelfoldiDijtablazat_MaiNaponARegiDijak()
        {
            var m = Belfoldi(DateTime.Today);
            Assert.Empty(UcsHaSorok(m));
            Assert.Equal(("1000,5000", "1500,2500"), (m.AlapszolgDijak.Single().sSulyhatarok, m.AlapszolgDijak.Single().sDijak));
        }

        [Fact]
        public void F1_NemzetkoziDijtablazat_ANapraErvenyesZonadijak()
        {
            var m = Nemzetkozi(Uj);
            Assert.True(m.VanDijAdat);
            Assert.True(m.IsBarholFelveheto);
            // NemzetkoziDijtablazatWindowViewModel.GetNemzetkoziCsomagAlapdijak for zone C1.
            var c1 = m.AlapszolgDijak.Single(a => a.sSzolg == "A_121_CSG" && a.sVszlt == "C1");
            Assert.Equal(new[] { "2 kg: 9500", "30 kg: 21000" }, c1.sSulyhatarok.Split(',').Select((s, i) => $"{double.Parse(s) / 1000} kg: {c1.sDijak.Split(',')[i]}"));
            Assert.Equal(("1000,5000", "9000,12000"), (Nemzetkozi(DateTime.Today).AlapszolgDijak.Single().sSulyhatarok, Nemzetkozi(DateTime.Today).AlapszolgDijak.Single().sDijak));
        }

        [Fact]
        public void F1_ErvenyessegElott_NincsMegallapodas()
        {
            // Before the agreement's version the list is empty: the view model's rule asks for an agreement (VALASSZON_MEGALLAPODAST).
            Assert.Empty(new UnitOfWorkLocalDb().JegyzekRepo.ListAktivMegallapodasok(DateTime.Today.AddDays(-10)));
            Assert.Empty(new UnitOfWorkLocalDb().NemzetkoziJegyzekRepo.ListAktivMegallapodasok(DateTime.Today.AddDays(-10)));
            // An agreement wrapped with a date that has no fee version has no fee data (NINCS_DIJADAT).
            Assert.False(new Megallapodas(new UnitOfWorkLocalDb().JegyzekRepo.ListAktivMegallapodasok(DateTime.Today).Single(), DateTime.Today.AddYears(2)).VanDijAdat);
            // Without fee data no call-off, inverse or exchange service is usable.
            var dijNelkul = new Megallapodas(new UnitOfWorkLocalDb().JegyzekRepo.ListAktivMegallapodasok(DateTime.Today).Single(), DateTime.Today.AddYears(2));
            Assert.Equal((false, false, false), (dijNelkul.IsLehivasIgenybeveheto, dijNelkul.IsInverzIgenybeveheto, dijNelkul.IsCsereIgenybeveheto));
            var nemzetkoziDijNelkul = new NemzetkoziMegallapodas(new UnitOfWorkLocalDb().NemzetkoziJegyzekRepo.ListAktivMegallapodasok(DateTime.Today).Single(), DateTime.Today.AddYears(2));
            Assert.Equal((false, false), (nemzetkoziDijNelkul.IsLehivasIgenybeveheto, nemzetkoziDijNelkul.IsInverzIgenybeveheto));
        }
    }
}
