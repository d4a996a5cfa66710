// A4 and B3 through the Logic as App and AktivaciosKodBeszerzesViewModel call it, against the update web service
// replacement (Kornyezet): the activation gate refuses, and the online check downloads the client file (with its key
// from genericUpdaterFunction type 1), the global master data and the software update, and acknowledges the client file.
using System;
using System.IO;
using System.Linq;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Download;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.KulsoSzolgaltatasok
{
    /// <summary>
    /// The constructor and Dispose both empty the installation's torzs and updates folders, so
    /// files downloaded in one test can't satisfy another test's File.Exists checks.
    /// </summary>
    public class FrissitesTests : IDisposable
    {
        /// <summary>
        /// This field points at the shared server that Kornyezet's static constructor started once.
        /// The tests read its Acknowledgements list.
        /// </summary>
        private readonly global::UpdateService.UpdateServer _frissito = Kornyezet.Frissito;
        private readonly TesztCeg _ceg = new TesztCeg();

        public FrissitesTests()
        {
            Kornyezet.TelepitesiMappakTorlese();
        }

        public void Dispose()
        {
            Kornyezet.TelepitesiMappakTorlese();
            _ceg.Dispose();
        }

        [Fact]
        public void A4_az_aktivalas_kapuja_elutasit_es_a_program_mogotte_marad()
        {
            // A fresh key on each run, sent both in the direct request and to the manager.
            var kulcs = Sickratizer.Instance.CreateKey();
            // The gate's own answer, through the client the manager uses: a refusal, not a failure.
            CikUpdaterServiceBroker.GetClient().getTeljesTorzs(CikUpdaterServiceBroker.GetRequestHeader(),
                new getTeljesTorzs { xoRequest = new UpdateRequestTorzs { DesktopId = DesktopIdManager.GetDesktopId(), SAPVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito, TitkositoKulcs = kulcs } },
                out var valasz);
            Assert.Equal(ResponseTypeEnum.DoNothing, valasz.getTeljesTorzsResult.ResponseType);

            Func<string, string> f = new ActivationCodeManager().GetUgyfelFajlUrl;
            // BeginInvoke runs the call on the thread pool, and EndInvoke blocks until it returns
            // the URL.
            var url = f.EndInvoke(f.BeginInvoke(kulcs, null, f));

            // No URL: the view model starts no download and the activation window stays.
            Assert.Null(url);
            Assert.False(new ActivationCodeManager().VanAktivaciosKod);
        }

        [Fact]
        public void B3_online_ellenorzes_letolti_a_frissiteseket_es_nyugtaz()
        {
            var azonosito = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;
            // The name is built from the user's identifier, ABC and 1. The .ckk file beside it
            // holds its key.
            var ugyfelFajl = "CIK_" + azonosito + "_ABC_1.ugyfelfajl";
            Kornyezet.FrissitoFajl("torzs/" + ugyfelFajl, "ugyfelfajl tartalom");
            Kornyezet.FrissitoFajl("torzs/" + ugyfelFajl + ".ckk", "KULCS0123456789A");
            Kornyezet.FrissitoFajl("global/Cimadatok.xml", "<CimAdatok />");
            Kornyezet.FrissitoFajl("software/cimiratkitolto_8.25.4.1.exe", "MZ telepito");

            // The desktop id is read before the update checks. CheckForUpdates downloads in the
            // background, which is why the results below are polled.
            DesktopIdManager.GetDesktopId();
            UpdateManager.Instance.HasDownloadedUpdate();
            UpdateManager.Instance.CheckForUpdates();

            var torzs = FelhasznaloEntity.AktualisFelhasznalo.TorzsKonyvtarPath;
            Func<string, string, bool> megjott = (fajl, tartalom) => File.Exists(fajl) && File.ReadAllText(fajl) == tartalom;
            // The test waits for the acknowledgement only. The next two assertions don't poll, so
            // they expect the client file and its key to be in place by then.
            Assert.True(Kornyezet.Var(() => _frissito.Acknowledgements.Contains(azonosito)));
            Assert.True(megjott(Path.Combine(torzs, ugyfelFajl), "ugyfelfajl tartalom"));
            Assert.Equal("KULCS0123456789A", Sickratizer.Instance.LoadFromFile(Path.Combine(torzs, ugyfelFajl + ".ckk")));
            Assert.True(Kornyezet.Var(() => megjott(Path.Combine(UpdateManager.GlobalKonyvtarPath, "Cimadatok.xml"), "<CimAdatok />")));
            Assert.True(Kornyezet.Var(() => megjott(Path.Combine(UpdateManager.UpdateKonyvtarPath, "cimiratkitolto_8.25.4.1.exe"), "MZ telepito")));
            // COUNT(*) comes back as a boxed long, so it only equals 1L. Comparing it with an int
            // 1 would fail.
            Assert.True(Kornyezet.Var(() => TesztCeg.Sql(_ceg.Global, "SELECT COUNT(*) FROM Beallitasok WHERE Kulcs = 'DL_SOFT'").Equals(1L)));
        }

        [Fact]
        public void B1_a_letoltott_ugyfelfajl_betoltese_kulcsfajllal()
        {
            // The company as activation leaves it: the user has its activation code.
            var felhasznalo = FelhasznaloEntity.AktualisFelhasznalo;
            felhasznalo.AktivaciosKod = "ABC";
            // The activation code is set both on the in-memory user and in the Felhasznalok row.
            TesztCeg.Sql(_ceg.Global, "UPDATE Felhasznalok SET AktivaciosKod = @p0 WHERE Azonosito = @p1", "ABC", felhasznalo.Azonosito);
            var ugyfelFajl = Path.Combine(felhasznalo.TorzsKonyvtarPath, "CIK_" + felhasznalo.Azonosito + "_ABC_2.ugyfelfajl");
            var kulcs = Sickratizer.Instance.CreateKey();
            Directory.CreateDirectory(felhasznalo.TorzsKonyvtarPath);
            Assert.True(Sickratizer.Instance.WriteKeyToFile(kulcs, ugyfelFajl + ".ckk"));
            // The "s" format writes the timestamp as yyyy-MM-ddTHH:mm:ss.
            var xml = "<?xml version=\"1.0\" encoding=\"windows-1250\"?><ugyfelfajl><eloallitas_datuma>" + DateTime.Now.AddMinutes(1).ToString("s") + "</eloallitas_datuma>"
                + "<ugyfel_adat><ugyfel_azon>" + felhasznalo.Azonosito + "</ugyfel_azon><aktivacios_kod>ABC</aktivacios_kod><ugyfel_nev>Teszt Kft</ugyfel_nev><ugyfelkod>ABC</ugyfelkod>"
                + "<bankszamla_szamok><szamla><bankszamlaszam>11111111-22222222-33333333</bankszamlaszam><tulajdonos_nev>Teszt Kft</tulajdonos_nev></szamla></bankszamla_szamok></ugyfel_adat></ugyfelfajl>";
            // The file is encrypted with the same key that was written to the .ckk file.
            File.WriteAllBytes(ugyfelFajl, Titkositas(System.Text.Encoding.GetEncoding("windows-1250").GetBytes(xml), kulcs));

            var kesz = new System.Threading.ManualResetEventSlim();
            EventHandler vege = (s, e) => kesz.Set();
            // The handler is attached before the load starts and removed in finally, so the
            // singleton doesn't keep it for other tests.
            UpdateManager.Instance.LocalUpdateFinished += vege;
            try
            {
                UpdateManager.Instance.UpdateLocalData();
                // The wait fails the test if the event doesn't fire within 30 seconds.
                Assert.True(kesz.Wait(TimeSpan.FromSeconds(30)));
            }
            finally
            {
                UpdateManager.Instance.LocalUpdateFinished -= vege;
            }

            Assert.True(UpdateManager.Instance.VoltAdatBetoltes);
            // Both the client file and its key file are gone after a successful load.
            Assert.False(File.Exists(ugyfelFajl));
            Assert.False(File.Exists(ugyfelFajl + ".ckk"));
            Assert.Equal("11111111-22222222-33333333", TesztCeg.Sql(_ceg.Lokalis, "SELECT Szamlaszam FROM Szamlaszamok"));
            Assert.Equal(Path.GetFileName(ugyfelFajl), TesztCeg.Sql(_ceg.Lokalis, "SELECT FajlNev FROM IrasvedettAdat WHERE Tartalom = 'TA_DIJADATOK'"));
        }

        /// <summary>The client file's encryption: AES-128-CBC, zero IV, PKCS7, the key's UTF-8 bytes (as Sickratizer.Decrypt reads it).</summary>
        private static byte[] Titkositas(byte[] adat, string kulcs)
        {
            using (var aes = System.Security.Cryptography.Aes.Create())
            {
                aes.Mode = System.Security.Cryptography.CipherMode.CBC;
                aes.Padding = System.Security.Cryptography.PaddingMode.PKCS7;
                // The key's UTF-8 bytes must number 16, 24 or 32, or the Key setter throws.
                aes.Key = System.Text.Encoding.UTF8.GetBytes(kulcs);
                aes.IV = new byte[16];
                // PKCS7 always pads, so the output is the input rounded up to the next 16-byte
                // block. For example, 100 bytes become 112, and 96 bytes also become 112.
                return aes.CreateEncryptor().TransformFinalBlock(adat, 0, adat.Length);
            }
        }
    }
}
