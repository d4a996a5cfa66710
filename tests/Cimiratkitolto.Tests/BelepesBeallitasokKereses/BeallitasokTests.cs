/*
 * These tests check that each settings page's values survive a save through BeallitasokManager and
 * a later read, and they check the defaults a fresh database gives. Most tests save inside a using
 * block on one manager and then read back through a new one. UjIndulas clears the manager's static
 * cache first, in the constructor and again between save and read, so the read comes from the
 * database and not from the object that was just saved. The class sits in the xUnit collection
 * "Logic", so it never runs in parallel with the other classes in that collection.
 */
using System;
using System.Linq;
using System.Reflection;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.BelepesBeallitasokKereses
{
    /// <summary>
    /// G1–G6: the settings pages save through BeallitasokManager as their view models do (AlapbeallitasokWizardModel,
    /// ucBeallitasokEmailViewModel, ucEfjKuldesBeallitasViewModel, ucCimiratNyomtatasBeallitasViewModel,
    /// ucTajekoztatoEmailBeallitasViewModel, FigyUzViewModel), and the program reads them back.
    /// </summary>
    [Collection("Logic")]
    public class BeallitasokTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance of the class for every test, so each test gets its own
        /// TesztCeg, and Dispose releases it when that test ends.
        /// </summary>
        private readonly TesztCeg _ceg = new TesztCeg();

        /// <summary>
        /// Clearing the cache here keeps settings cached by an earlier test in the same process out
        /// of this one.
        /// </summary>
        public BeallitasokTests() => UjIndulas();

        public void Dispose() => _ceg.Dispose();

        /// <summary>The manager keeps the basic settings and the import layout for the process; a new start reads them from the database.</summary>
        private static void UjIndulas()
        {
            // Static fields take a null target in SetValue. If either field is renamed or stops
            // being static, GetField returns null and the SetValue call throws, which fails every
            // test in the class from the constructor.
            foreach (string mezo in new[] { "_alapbeallitasok", "_kuldemenyImportSzerkezet" })
                typeof(BeallitasokManager).GetField(mezo, BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
        }

        [Fact]
        public void G1_Alapbeallitasok_MentveEsUjraBeolvasva()
        {
            // AlapbeallitasokWizardModel: loaded in the constructor, the steps edit it, Finish saves it.
            var alap = new BeallitasokManager().GetAlapbeallitasok();
            alap.UtanvetelKezelese = "UV_KP";
            alap.OrzesiIdo = "10";
            alap.ArchivalasXNaponta = 7;
            alap.ArchivalasXNapnalRegebbiekre = 45;
            alap.AutoJegyzekExport = true;
            alap.AutoJegyzekExportMappa = @"C:\Export";
            alap.HostMachineName = "GAZDAGEP";
            // Only an entry that is exactly "K_TER;0" becomes "K_TER;1", and every other entry is
            // kept. If the list already holds "K_TER;1", it is unchanged and the Contains check
            // below still passes.
            alap.Kulonszolgaltatasok = alap.Kulonszolgaltatasok.Select(k => k == "K_TER;0" ? "K_TER;1" : k).ToList();
            using (var manager = new BeallitasokManager())
                manager.SavAlapbeallitasok(alap);

            // Without this, GetAlapbeallitasok could return the cached object and would prove
            // nothing about the database.
            UjIndulas();
            var beolvasott = new BeallitasokManager().GetAlapbeallitasok();
            Assert.Equal(("UV_KP", "10", 7, 45, true, @"C:\Export"), (beolvasott.UtanvetelKezelese, beolvasott.OrzesiIdo, beolvasott.ArchivalasXNaponta,
                beolvasott.ArchivalasXNapnalRegebbiekre, beolvasott.AutoJegyzekExport, beolvasott.AutoJegyzekExportMappa));
            Assert.Contains("K_TER;1", beolvasott.Kulonszolgaltatasok);
            // The equal count shows that the save neither duplicated nor dropped entries.
            Assert.Equal(alap.Kulonszolgaltatasok.Count, beolvasott.Kulonszolgaltatasok.Count);
            // This flag was never set, so it must still read back as false.
            Assert.False(beolvasott.TobbFelhasznalosUzemmod);
            Assert.Equal("GAZDAGEP", beolvasott.HostMachineName);
        }

        [Fact]
        public void G1_Alapbeallitasok_AlapertekekUresAdatbazisban_HianyzoKulonszolgaltatasPotolva()
        {
            var alap = new BeallitasokManager().GetAlapbeallitasok();
            // These are the defaults of a database holding no basic settings.
            Assert.Equal(("UV_AT", "5", 30, 100, true), (alap.UtanvetelKezelese, alap.OrzesiIdo, alap.ArchivalasXNaponta, alap.ArchivalasXNapnalRegebbiekre, alap.SzallitmanyEgyuttesKezbesitese));
            Assert.Equal(18, alap.Kulonszolgaltatasok.Count);

            // A list stored by an older version lacks K_KNY and K_EXT: they are added, off.
            TesztCeg.Sql(_ceg.Lokalis, "INSERT INTO Beallitasok (Kulcs, Ertek) VALUES ('ALAPBEALL_KULONSZOLGALTATASOK', 'K_TER;1')");
            // The defaults read at the start of this test are cached, so the cache must be cleared
            // before the stored row is read.
            UjIndulas();
            // One stored entry plus the two missing ones, each added as ";0", gives exactly three,
            // in this order. None of the other 18 defaults is added to a stored list.
            Assert.Equal(new[] { "K_TER;1", "K_KNY;0", "K_EXT;0" }, new BeallitasokManager().GetAlapbeallitasok().Kulonszolgaltatasok);
        }

        [Fact]
        public void G2_SmtpEsLevelcimek_MentveEsUjraBeolvasva()
        {
            // ucBeallitasokEmailViewModel.SaveExecute with authentication.
            var smtpSettings = new SmtpBeallitasok { bAuthNeeded = true, smtpPassword = "smtp-jelszo", smtpUser = "cik@ceg.test", sslEnabled = true, cramMD5 = false, smtpServerName = "smtp.ceg.test", smtpPort = 587 };
            var emailcimbeallitasok = new EmailCimBeallitasok { feladoEFJ = "efj@ceg.test", feladoTajekoztato = "info@ceg.test", cimzettEFJCc = "masolat@ceg.test", cimzettTajekoztatoMasolatFeladonak = true };
            using (var beallitasokManager = new BeallitasokManager())
            {
                beallitasokManager.SaveSmtpBeallitasok(smtpSettings);
                beallitasokManager.SaveEmailCimBeallitasok(emailcimbeallitasok);
            }

            // No UjIndulas is needed before these reads, because it clears only the basic settings
            // and the import layout.
            var smtp = new BeallitasokManager().GetSmtpBeallitasok();
            var cimek = new BeallitasokManager().GetEmailCimBeallitasok();
            Assert.Equal((true, "cik@ceg.test", true, "smtp.ceg.test", 587), (smtp.bAuthNeeded, smtp.smtpUser, smtp.sslEnabled, smtp.smtpServerName, smtp.smtpPort));
            // The raw value under SMTP_PASSWORD in the Global database must differ from the plain
            // password. The getter must still give the password back as it was entered.
            Assert.NotEqual("smtp-jelszo", TesztCeg.Sql(_ceg.Global, "SELECT Ertek FROM Beallitasok WHERE Kulcs = 'SMTP_PASSWORD'"));
            Assert.Equal("smtp-jelszo", smtp.smtpPassword);
            // feladoHibajelzes was never set, and it must read back as an empty string, not null.
            Assert.Equal(("efj@ceg.test", "info@ceg.test", "masolat@ceg.test", true, ""), (cimek.feladoEFJ, cimek.feladoTajekoztato, cimek.cimzettEFJCc, cimek.cimzettTajekoztatoMasolatFeladonak, cimek.feladoHibajelzes));
            // Saving the email settings must leave this unrelated setting at its default, false.
            Assert.False(new BeallitasokManager().GetKuldemenyVarazsloBeallitasok().AutomatikusKuldemenyTipusValsztas);
        }

        [Fact]
        public void C13_ImportSzerkezet_HulladekOszlopMentveEsUjraBeolvasva()
        {
            using (var mgr = new BeallitasokManager())
                mgr.SaveKuldemenyImportSzerkezet(new KuldemenyImportSzerkezet { Nev = "1", Irszam = "2", Hulladek = "3" });

            // The import layout is one of the two cached values, so the cache is cleared before
            // the read.
            UjIndulas();
            var szerkezet = new BeallitasokManager().GetKuldemenyImportSzerkezet();
            Assert.Equal(("1", "2", "3"), (szerkezet.Nev, szerkezet.Irszam, szerkezet.Hulladek));
        }

        [Fact]
        public void G3_EfjKuldes_CsatornaEsMappaMentve()
        {
            // ucEfjKuldesBeallitasViewModel.SaveExecute: the folder is made first.
            string mappa = System.IO.Path.Combine(_ceg.Mappa, "EFJ");
            // The folder is created before the save, in the same order as on the settings page.
            if (!System.IO.Directory.Exists(mappa))
                System.IO.Directory.CreateDirectory(mappa);
            using (var mgr = new BeallitasokManager())
                mgr.SaveEfjKuldesBeallitas(new EfjKuldesBeallitas { BizonylatNyomtatas = true, EFJAutoKuldes = false, CelMappa = mappa, Csatorna = EfjCsatorna.Adathordozo });

            var efj = new BeallitasokManager().GetEfjKuldesBeallitas();
            Assert.Equal((EfjCsatorna.Adathordozo, mappa, true, false), (efj.Csatorna, efj.CelMappa, efj.BizonylatNyomtatas, efj.EFJAutoKuldes));
            // The folder must still exist after the save.
            Assert.True(System.IO.Directory.Exists(mappa));
        }

        [Fact]
        public void G3_EfjKuldes_AlapertekEmailATelepitesiMappaba()
        {
            var efj = new BeallitasokManager().GetEfjKuldesBeallitas();
            // By default the folder is USER\EFJ under the install path, joined with backslashes.
            Assert.Equal((EfjCsatorna.Email, $@"{Infrastructure.ApplicationInstallPath}\USER\EFJ", false, true), (efj.Csatorna, efj.CelMappa, efj.BizonylatNyomtatas, efj.EFJAutoKuldes));
        }

        [Fact]
        public void G4_NyomtatasEsQrSorrend_NyomtatokEsQrSorrendVisszaolvashatok()
        {
            // m is kept so that the comparison at the end runs on the same manager that gave the
            // values for the page.
            var m = new BeallitasokManager();
            var oCim = m.GetCimiratNyomtatasBeallitas();
            var qr = m.GetQrKodBeallitasok();

            // AlapertelmezettNyomtatoCommand: the print dialog's choice, serialized, for the label and the list. (Mono's
            // PrinterSettings can't be serialized, so the text stands for what PrinterSettingsSerializer gives on Windows.)
            string nyomtato = "0001000000ffffffff01000000";
            oCim.sAlapertelmezettNyomtatoCimiratA4 = nyomtato;
            oCim.sAlapertelmezettNyomtatoFeladojegyzek = nyomtato;
            oCim.bAlapertelmezettNyomtatoEngedelyezveCimiratA4 = oCim.bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek = true;
            oCim.iFeladojegyzekPeldany = 3;
            // QrKodUpExecute on Ugyfeladat2 (Sorszam 3 → 2), the item above moves down; two items chosen.
            var elem = qr.Tartalom.Single(t => t.Tipus == QrKodTartalomTipus.Ugyfeladat2);
            // The neighbour is looked up by elem.Sorszam - 1 before elem changes. For example, the
            // item at 2 goes to 3, and then Ugyfeladat2 goes from 3 to 2. If there were no item
            // one place above, Single would throw.
            qr.Tartalom.Single(t => t.Sorszam == elem.Sorszam - 1).Sorszam += 1;
            elem.Sorszam -= 1;
            elem.Kivalasztva = true;
            qr.Tartalom.Single(t => t.Tipus == QrKodTartalomTipus.Csomagazonosito).Kivalasztva = true;
            qr.IsAktiv = true;
            qr.SzabadSzoveg = "";
            using (var mgr = new BeallitasokManager())
            {
                mgr.SaveCimiratNyomtatasBeallitas(oCim);
                mgr.SaveQrKodBeallitas(qr);
            }

            var cim = new BeallitasokManager().GetCimiratNyomtatasBeallitas();
            // The third printer was never set, so it must read back as an empty string.
            Assert.Equal((nyomtato, nyomtato, ""), (cim.sAlapertelmezettNyomtatoCimiratA4, cim.sAlapertelmezettNyomtatoFeladojegyzek, cim.sAlapertelmezettNyomtatoTertiveveny));
            Assert.Equal((true, true, 3), (cim.bAlapertelmezettNyomtatoEngedelyezveCimiratA4, cim.bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek, cim.iFeladojegyzekPeldany));
            // BackExecute: the page's values against the stored ones; a changed copy count alone needs the confirmation.
            Assert.True(m.CimiratNyomtatasBeallitasEgyezik(oCim, cim));
            oCim.iFeladojegyzekPeldany = 4;
            // Changing only the copy count, from 3 to 4, must be enough to make the two differ.
            Assert.False(m.CimiratNyomtatasBeallitasEgyezik(oCim, cim));
            var qrVissza = new BeallitasokManager().GetQrKodBeallitasok();
            Assert.True(qrVissza.IsAktiv);
            // The expected order implies the defaults Csomagazonosito, Ugyfeladat1, Ugyfeladat2,
            // SzabadSzoveg, with the middle two swapped.
            Assert.Equal(new[] { QrKodTartalomTipus.Csomagazonosito, QrKodTartalomTipus.Ugyfeladat2, QrKodTartalomTipus.Ugyfeladat1, QrKodTartalomTipus.SzabadSzoveg }.ToArray(),
                qrVissza.Tartalom.OrderBy(t => t.Sorszam).Select(t => t.Tipus).ToArray());
            // Only the two chosen items come back as chosen, and they come back in Sorszam order.
            Assert.Equal(new[] { QrKodTartalomTipus.Csomagazonosito, QrKodTartalomTipus.Ugyfeladat2 }, qrVissza.Tartalom.Where(t => t.Kivalasztva).OrderBy(t => t.Sorszam).Select(t => t.Tipus).ToArray());
        }

        [Fact]
        public void G4_NyomtatoBeallitas_HibasSzovegbolNincsNyomto()
        {
            // The stored text is hex of the serialized settings; anything else gives no printer (the dialog opens on the default).
            Assert.Null(PrinterSettingsSerializer.Instance.ToPrinterSettings("nem hex"));
            // "abc" is made only of hex digits, but its length is odd, so it still gives null.
            Assert.Null(PrinterSettingsSerializer.Instance.ToPrinterSettings("abc"));
            Assert.Null(PrinterSettingsSerializer.Instance.ToPrinterSettings(""));
            var alap = new BeallitasokManager().GetCimiratNyomtatasBeallitas();
            // These are the defaults of a database where nothing was saved: no printer, 2 list
            // copies, 1 summary copy and the default save folder.
            Assert.Equal(("", 2, 1, @"C:\Címiratképek"), (alap.sAlapertelmezettNyomtatoFeladojegyzek, alap.iFeladojegyzekPeldany, alap.iFeladasOsszesitoPeldany, alap.sCimiratMentesiUtvonal));
        }

        [Fact]
        public void G5_TajekoztatoLevelSablon_MentveEsUjraBeolvasva()
        {
            // ucTajekoztatoEmailBeallitasViewModel: the page's values are saved, then compared with the stored ones on Back.
            var uj = new TajekoztatoEmailBeallitas { Aktiv = true, HtmlCustom = "<p>Kedves |NEV|!</p>|TABLE|" };
            using (var mgr = new BeallitasokManager())
                mgr.SaveTajekoztatoEmailBeallitas(uj);

            using (var mgr = new BeallitasokManager())
            {
                var veled = mgr.GetTajekoztatoEmailBeallitas();
                Assert.Equal((true, "<p>Kedves |NEV|!</p>|TABLE|"), (veled.Aktiv, veled.HtmlCustom));
                // The settings read back compare equal to the object that was saved.
                Assert.True(mgr.TajekoztatoEmailBeallitasEgyezik(uj, veled));
                // A different HtmlCustom with the same Aktiv must compare unequal.
                Assert.False(mgr.TajekoztatoEmailBeallitasEgyezik(new TajekoztatoEmailBeallitas { Aktiv = true, HtmlCustom = "" }, veled));
            }
        }

        [Fact]
        public void C11_TajekoztatoLevel_UjTelepitesen_ASablonbolKeszul()
        {
            // TajekoztatoEmail: its constructor reads the settings and the template (Global.dat), EmailKuldes makes the body.
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kovács Éva", "1011", "Budapest", "Fő", "utca", "2"), 500);
            using (var mgr = new BeallitasokManager())
                mgr.SaveTajekoztatoEmailBeallitas(new TajekoztatoEmailBeallitas { Aktiv = true, HtmlCustom = "Csomagja úton van." });
            // Single requires the list to hold exactly the one consignment recorded above.
            var kuldemeny = new Feladojegyzek(jegyzek.Id).Kuldemenyek.Single();

            string body;
            using (var mgr = new BeallitasokManager())
                body = mgr.TajekoztatoEmailLegeneralasa(mgr.GetTajekoztatoEmailBeallitas(), mgr.GetTajekoztatoEmailBeallitasPostaTemplate(), new[] { kuldemeny }.ToList());

            Assert.NotNull(body);
            // The partner's name must appear after the non-breaking-space entity, with this exact
            // spacing.
            Assert.Contains("Tisztelt&nbsp; Kovács Éva!", body);
            Assert.Contains("Csomagja úton van.", body);
            // The link text must be the consignment's Azonosito.
            Assert.Contains($">{kuldemeny.Azonosito}</a>", body);
        }

        [Fact]
        public void G6_Figyelmeztetes_KuszobMentve()
        {
            // FigyUzViewModel.SaveExecute: an empty count or day field is stored as 0.
            int? db = 150, nap = null;
            var beallitas = new FigyelmeztetoUzenetBeallitas { bUjFeladojegyzekNyitasakor = false, bUjKuldemenyRogzitesekor = true };
            // This mirrors the page: 150 is kept as 150, and the empty day field (null) becomes 0.
            beallitas.iDarab = !db.HasValue ? 0 : db.Value;
            beallitas.iNap = !nap.HasValue ? 0 : nap.Value;
            using (var bm = new BeallitasokManager())
                bm.SaveFigyelmeztetoUzenetBeallitas(beallitas);

            // MainWindow.RagszamEllenorzes: 100 numbers left, 1 needed, threshold 150 → "few numbers" on recording.
            var figy = new BeallitasokManager().GetFigyelmeztetoUzenetBeallitas();
            Assert.Equal((false, true, 150, 0), (figy.bUjFeladojegyzekNyitasakor, figy.bUjKuldemenyRogzitesekor, figy.iDarab, figy.iNap));
            // The argument 1 is the count of numbers needed for one recording.
            int mennyi = new Cimiratkitolto.DataRepository.UnitOfWorkLocalDb().Ragszamok.GetFelhasznalhatoRagszamok(1);
            // The numbers left after taking one must be at or below the stored threshold of 150,
            // which is the condition for the warning.
            Assert.True(mennyi - 1 <= figy.iDarab);
        }

        [Fact]
        public void G6_Figyelmeztetes_Alapertekek()
        {
            var figy = new BeallitasokManager().GetFigyelmeztetoUzenetBeallitas();
            // These are the defaults when no warning settings are stored: both checks on, a
            // threshold of 300 and 14 days.
            Assert.Equal((true, true, 300, 14), (figy.bUjFeladojegyzekNyitasakor, figy.bUjKuldemenyRogzitesekor, figy.iDarab, figy.iNap));
        }
    }
}
