/*
 * Saves, edits and deletes domestic and international partners and their addresses through the two
 * address managers, after asserting the checks the screens run first. The helpers fill every
 * optional text field with "" and fix the street, so tests differ only in name, postcode,
 * settlement, house number, country or delivery mode. Later steps read partner.Id and cim.Id after
 * a save, so the tests depend on the save calls filling those in. The modification-flag tests pass
 * an edited copy that carries a stored address's Id and read the out flag that the manager
 * reports.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Nemzetkozi;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Cimiratkitolto.Tests.Logic;
using Xunit;
using GuiEllenorzes = Cimiratkitolto.Gui.PartnerEllenorzes;

namespace Cimiratkitolto.Tests.KuldemenyekPartnerek
{
    /// <summary>
    /// D1/D2: partners and addresses as ucPartnerekViewModel / ucNemzetkoziPartnerekViewModel save them
    /// (new partner, new address, modify, delete address) after the data view model's checks.
    /// </summary>
    [Collection("Logic")]
    public class PartnerTests : IDisposable
    {
        /// <summary>
        /// Each test gets its own test company, released by Dispose.
        /// </summary>
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        /// <summary>
        /// Optional fields are set to "" rather than left null.
        /// </summary>
        private static PartnerEntity Partner(string nev) => new PartnerEntity { Nev = nev, Email = "", Telefonszam = "", PartnerKod = "", Fax = "", SzervezetNev = "", Ugyfeladat1 = "", Ugyfeladat2 = "" };
        /// <summary>
        /// Every domestic address is on Fő utca with delivery mode "HA", so only postcode,
        /// settlement and house number vary.
        /// </summary>
        private static CimekEntity Cim(string irsz, string telepules, string hazszam) => new CimekEntity { Irsz = irsz, Telepules = telepules, KozteruletNev = "Fő", Jelleg = "utca", Hazszam = hazszam, KezbesitesiMod = "HA", Megnevezes = "", Megjegyzes = "" };

        /// <summary>ucPartnerAdatokViewModel's checks (ErvenyesPartnerAdatok, ErvenyesCimadat) for a new partner.</summary>
        private static bool Ervenyes(PartnerEntity partner, CimekEntity cim)
            => GuiEllenorzes.ErvenyesPartnerAdat(partner, PartnerEllenorzes.EllenorzesTipus.UjPartner, 150) && GuiEllenorzes.ErvenyesCimadat(cim, out _, out _);

        [Fact]
        public void D1_BelfoldiPartnerUjCimModositasTorles()
        {
            var manager = new PartnerAdatokManager(true);
            var partner = Partner("Kovács Éva");
            var cim = Cim("1011", "Budapest", "2");
            // The checks run before the save, as on the new-partner screen.
            Assert.True(Ervenyes(partner, cim));
            manager.SavePartnerEsCimadat(partner, cim, false, true, true, true);          // UjPartnerRogzites

            var ujCim = Cim("1011", "Budapest", "7");
            Assert.True(GuiEllenorzes.ErvenyesCimadat(ujCim, out _, out _));
            ujCim.PartnerId = partner.Id;                                                  // UjCimadatRogzites
            manager.SaveCimadat(ujCim, false);
            manager.UpdatePartner(partner);

            partner.Email = "eva@pelda.hu";                                                // Modositas
            var ab = new BeallitasokManager().GetAlapbeallitasok();
            // The two Ugyfeladat values come from the stored default settings, not from the
            // partner.
            manager.UpdatePartnerEsCimadat(partner, cim, ab.Ugyfeladat1, ab.Ugyfeladat2);

            // GetCim reloads the first address (house number 2) by its Id. Deleting it leaves only
            // the house-number-7 address.
            manager.DeleteCimekEntities(new List<CimekEntity> { manager.GetCim(cim.Id) }); // CimTorlesCommand

            var cimek = manager.Cimadatok(true);
            var megmaradt = Assert.Single(cimek);
            // The tuple compares the house number, name and new email in one assertion.
            Assert.Equal(("7", "Kovács Éva", "eva@pelda.hu"), (megmaradt.Hazszam, megmaradt.Partner.Nev, megmaradt.Partner.Email));
        }

        [Fact]
        public void D1_CsakMegjegyzesVagyMasPartnerCimereModositvaJelezve()
        {
            var manager = new PartnerAdatokManager(true);
            // Another partner's address (Budapest, house number 7) is stored first, so masCim
            // below matches data that belongs to that partner.
            manager.SavePartnerEsCimadat(Partner("Nagy Péter"), Cim("1011", "Budapest", "7"), false, true, true, true);
            var partner = Partner("Kovács Éva");
            var cim = Cim("1011", "Budapest", "2");
            manager.SavePartnerEsCimadat(partner, cim, false, true, true, true);

            // ucPartnerAdatokViewModel.SavePartnerEsCimadat: the stored address edited on the page.
            var megjegyzes = Cim("1011", "Budapest", "2");
            (megjegyzes.Id, megjegyzes.PartnerId, megjegyzes.Megjegyzes) = (cim.Id, partner.Id, "Kapucsengő");
            new PartnerAdatokManager(false).ModositottPartnerVagyCimadat(partner, megjegyzes, out _, out bool megjegyzesModositva, true, true, true, out _);
            var masCim = Cim("1011", "Budapest", "7");
            (masCim.Id, masCim.PartnerId) = (cim.Id, partner.Id);
            new PartnerAdatokManager(false).ModositottPartnerVagyCimadat(partner, masCim, out _, out bool cimModositva, true, true, false, out _);
            Assert.Equal((true, true), (megjegyzesModositva, cimModositva));
        }

        [Fact]
        public void D1_Ellenorzes_RovidNevEsIsmeretlenIranyitoszamElutasitva()
        {
            // Each of the three rejection cases is asserted separately: a two-letter name,
            // postcode 9999 with settlement Sehol, and an empty house number.
            Assert.False(Ervenyes(Partner("Ab"), Cim("1011", "Budapest", "2")));
            Assert.False(Ervenyes(Partner("Kovács Éva"), Cim("9999", "Sehol", "2")));
            Assert.False(Ervenyes(Partner("Kovács Éva"), Cim("1011", "Budapest", "")));
        }

        private static NemzetkoziPartnerEntity NemzetkoziPartner(string nev) => new NemzetkoziPartnerEntity { Nev = nev, SzervezetNev = "", Email = "", Telefonszam = "", Fax = "", Ugyfeladat1 = "", Ugyfeladat2 = "", PartnerKod = "" };
        /// <summary>
        /// Every international address is Wien, Ring 1 with mode "HA". Only the country code and
        /// the postcode vary.
        /// </summary>
        private static NemzetkoziCimekEntity NemzetkoziCim(string orszag, string irsz) => new NemzetkoziCimekEntity { OrszagKod = orszag, Irsz = irsz, Telepules = "Wien", Cim = "Ring 1", KezbesitesiMod = "HA", Megnevezes = "", Megjegyzes = "" };

        /// <summary>ucNemzetkoziPartnerAdatokViewModel's checks through NemzetkoziPartnerEllenorzes.</summary>
        private static bool NemzetkoziErvenyes(NemzetkoziPartnerEntity partner, NemzetkoziCimekEntity cim)
            => NemzetkoziPartnerEllenorzes.ErvenyesPartnerAdat(partner, NemzetkoziPartnerEllenorzes.EllenorzesTipus.UjPartner)
               && NemzetkoziPartnerEllenorzes.ErvenyesCimadat(cim, NemzetkoziPartnerEllenorzes.CimadatTipus.Cimzett);

        [Fact]
        public void D2_NemzetkoziPartnerMentesEsModositas()
        {
            var manager = new NemzetkoziPartnerAdatokManager(true);
            var partner = NemzetkoziPartner("Anna Huber");
            var cim = NemzetkoziCim("AT", "1010");
            Assert.True(NemzetkoziErvenyes(partner, cim));
            manager.SavePartnerEsCimadat(partner, cim, false, true, true, true);
            partner.Telefonszam = "+43123456";
            // The address is saved unchanged, so the saved record must show only the new phone
            // number.
            manager.UpdatePartnerEsCimadat(partner, cim, true, true);

            var mentett = Assert.Single(manager.Cimadatok(true));
            Assert.Equal(("AT", "1010", "Wien", "Anna Huber", "+43123456"), (mentett.OrszagKod, mentett.Irsz, mentett.Telepules, mentett.Partner.Nev, mentett.Partner.Telefonszam));
        }

        [Fact]
        public void D2_UjCimAKetKezbesitesiModbanMeglevoCimmel()
        {
            var manager = new NemzetkoziPartnerAdatokManager(true);
            var partner = NemzetkoziPartner("Anna Huber");
            // The same address is saved three times: first, with mode "RA" under a new entity with
            // the same name, and added to the first partner through SaveCimadat. The assertion
            // expects two stored addresses afterwards.
            manager.SavePartnerEsCimadat(partner, NemzetkoziCim("AT", "1010"), false, true, true, true);
            var raktarba = NemzetkoziCim("AT", "1010");
            raktarba.KezbesitesiMod = "RA";
            manager.SavePartnerEsCimadat(NemzetkoziPartner("Anna Huber"), raktarba, false, true, true, true);

            var ujCim = NemzetkoziCim("AT", "1010");
            ujCim.PartnerId = partner.Id;
            manager.SaveCimadat(ujCim);

            Assert.Equal(2, manager.Cimadatok(true).Count);
        }

        [Fact]
        public void D2_CsakMegjegyzesVagyMasPartnerCimereModositvaJelezve()
        {
            var manager = new NemzetkoziPartnerAdatokManager(true);
            manager.SavePartnerEsCimadat(NemzetkoziPartner("Franz Huber"), NemzetkoziCim("AT", "1020"), false, true, true, true);
            var partner = NemzetkoziPartner("Anna Huber");
            var cim = NemzetkoziCim("AT", "1010");
            manager.SavePartnerEsCimadat(partner, cim, false, true, true, true);

            var megjegyzes = NemzetkoziCim("AT", "1010");
            (megjegyzes.Id, megjegyzes.PartnerId, megjegyzes.Megjegyzes) = (cim.Id, partner.Id, "Hoftür");
            new NemzetkoziPartnerAdatokManager(false).ModositottPartnerVagyCimadat(partner, megjegyzes, out _, out bool megjegyzesModositva, true, true, true, out _);
            var masCim = NemzetkoziCim("AT", "1020");
            (masCim.Id, masCim.PartnerId) = (cim.Id, partner.Id);
            new NemzetkoziPartnerAdatokManager(false).ModositottPartnerVagyCimadat(partner, masCim, out _, out bool cimModositva, true, true, false, out _);
            Assert.Equal((true, true), (megjegyzesModositva, cimModositva));
        }

        [Fact]
        public void D2_Ellenorzes_IsmeretlenOrszagEsHianyzoNevElutasitva()
        {
            // An unknown country code XX and an empty name are rejected, each in its own
            // assertion.
            Assert.False(NemzetkoziErvenyes(NemzetkoziPartner("Anna Huber"), NemzetkoziCim("XX", "1010")));
            Assert.False(NemzetkoziErvenyes(NemzetkoziPartner(""), NemzetkoziCim("AT", "1010")));
        }
    }
}
