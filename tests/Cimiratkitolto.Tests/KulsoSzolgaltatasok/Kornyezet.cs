// Shared by the tests against the outside-service replacements: the SMTP receiver (on a free loopback port) and the update web service replacement
// (where the test app.config's appSettings point the program), each started once per test run, and the SMTP settings
// rows written as the settings view model writes them.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Download;
using Cimiratkitolto.Model;
using MimeKit;
using SmtpReceiver;
using UpdateService;

namespace Cimiratkitolto.Tests.KulsoSzolgaltatasok
{
    internal static class Kornyezet
    {
        public const string SmtpFelhasznalo = "cik@ceg.test";
        public const string SmtpJelszo = "smtp-titok";

        public static readonly string Mappa = Path.Combine(Path.GetTempPath(), "kornyezet_" + Guid.NewGuid().ToString("N"));
        public static readonly string LevelMappa = Path.Combine(Mappa, "levelek");
        public static readonly string FrissitoMappa = Path.Combine(Mappa, "frissito");
        public static readonly string FeltoltesMappa = Path.Combine(Mappa, "frissito", "efj");
        public static readonly Receiver Smtp;
        public static readonly UpdateServer Frissito;

        static Kornyezet()
        {
            log4net.Config.XmlConfigurator.Configure();
            // The web service replacement is started where the program's settings point (appSettings WebserviceUrl and
            // the credentials): Mono reads the configuration once per process and can't refresh it.
            var url = new Uri(GlobalConfigParameters.WebserviceUrl);
            var jelszo = new CustomSecurityHelper("<DECRYPTION_KEY>").DecryptData(GlobalConfigParameters.WebserviceAuthPassword);
            Frissito = new UpdateServer(url.Port, FrissitoMappa, FeltoltesMappa, GlobalConfigParameters.WebserviceAuthUsername, jelszo);
            Frissito.Start();
            Smtp = new Receiver(0, LevelMappa, SmtpFelhasznalo, SmtpJelszo);
            Smtp.Start();
        }

        /// <summary>
        /// The SMTP rows and sender addresses stored as ucBeallitasokEmailViewModel.SaveExecute stores them.
        /// </summary>
        public static void SmtpBeallitas(bool azonositas = false, bool cramMd5 = false, string jelszo = SmtpJelszo)
        {
            var smtpSettings = new SmtpBeallitasok { bAuthNeeded = azonositas };
            if (smtpSettings.bAuthNeeded)
            {
                smtpSettings.smtpPassword = jelszo;
                smtpSettings.smtpUser = SmtpFelhasznalo;
                smtpSettings.cramMD5 = cramMd5;
            }
            smtpSettings.smtpServerName = "127.0.0.1";
            smtpSettings.smtpPort = Smtp.Port;
            var emailcimbeallitasok = new EmailCimBeallitasok
            {
                feladoEFJ = "efj@ceg.test",
                feladoSzallitasRendeles = "rendeles@ceg.test",
                feladoTajekoztato = "tajekoztato@ceg.test",
                feladoHibajelzes = "hiba@ceg.test",
                feladoUgyfelszolgalat = "szolg@ceg.test",
                cimzettHibajelzesCc = "hibacc@ceg.test",
                cimzettUgyfelszolgalatCc = "szolgcc@ceg.test",
                cimzettUgyfelRendelkezesCc = "rendelkezescc@ceg.test",
                cimzettSzallitasRendelesCc = "rendelescc@ceg.test",
            };
            using (var beallitasokManager = new BeallitasokManager())
            {
                beallitasokManager.SaveSmtpBeallitasok(smtpSettings);
                beallitasokManager.SaveEmailCimBeallitasok(emailcimbeallitasok);
            }
        }

        /// <summary>A file the web service replacement offers (torzs/…, global/…, software/…).</summary>
        public static void FrissitoFajl(string nev, string tartalom)
        {
            var fajl = Path.Combine(FrissitoMappa, nev);
            Directory.CreateDirectory(Path.GetDirectoryName(fajl));
            File.WriteAllText(fajl, tartalom);
        }

        /// <summary>The install folder's master-data and update folders (torzs, updates), emptied.</summary>
        public static void TelepitesiMappakTorlese()
        {
            foreach (var mappa in new[] { "torzs", "updates" })
            {
                var utvonal = Path.Combine(Infrastructure.ApplicationInstallPath, mappa);
                if (Directory.Exists(utvonal))
                    Directory.Delete(utvonal, true);
            }
        }

        /// <summary>Runs the action and gives the messages that reached the receiver since, once there are as many as asked.</summary>
        public static List<MimeMessage> UjLevelek(int darab, Action muvelet)
        {
            Directory.CreateDirectory(LevelMappa);
            var regiek = new HashSet<string>(Directory.GetFiles(LevelMappa, "*.eml"));
            muvelet();
            var hatarido = DateTime.Now.AddSeconds(30);
            string[] ujak;
            while ((ujak = Directory.GetFiles(LevelMappa, "*.eml").Where(f => !regiek.Contains(f)).OrderBy(f => f).ToArray()).Length < darab
                   && DateTime.Now < hatarido)
            {
                Thread.Sleep(100);
            }
            return ujak.Select(f => MimeMessage.Load(f)).ToList();
        }

        /// <summary>Waits until the condition holds (a background job's result), at most 30 seconds.</summary>
        public static bool Var(Func<bool> feltetel)
        {
            var hatarido = DateTime.Now.AddSeconds(30);
            while (!feltetel() && DateTime.Now < hatarido)
            {
                Thread.Sleep(100);
            }
            return feltetel();
        }

        public static string[] Cimek(InternetAddressList lista) => lista.Mailboxes.Select(m => m.Address).ToArray();
    }
}
