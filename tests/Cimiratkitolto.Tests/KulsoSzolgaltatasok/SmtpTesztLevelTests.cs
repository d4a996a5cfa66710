// G2: SMTP settings saved and a test mail sent with them, as ucBeallitasokEmailViewModel does (SaveExecute, then on the
// next load GetSmtpBeallitasok/GetEmailCimBeallitasok and OnTestSelected → EmailSenderServiceFactory); without
// authentication through the built-in client, with CRAM-MD5 through the ActiveUp one. The password comes back from
// the settings table, so the mail only goes with CRAM-MD5 when the stored password decrypts.
using System.Linq;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Services.EmailSenderService.Implementation;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.KulsoSzolgaltatasok
{
    public class SmtpTesztLevelTests : System.IDisposable
    {
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        [Theory]
        [InlineData(false, false)]
        [InlineData(true, true)]
        public void G2_teszt_level_a_mentett_beallitasokkal(bool azonositas, bool cramMd5)
        {
            Kornyezet.SmtpBeallitas(azonositas, cramMd5);
            SmtpBeallitasok smtp;
            EmailCimBeallitasok cimek;
            using (var beallitasokManager = new BeallitasokManager())
            {
                smtp = beallitasokManager.GetSmtpBeallitasok();
                cimek = beallitasokManager.GetEmailCimBeallitasok();
            }
            var service = EmailSenderServiceFactory.Create(new SmtpSettings
            {
                ServerName = smtp.smtpServerName,
                SmtpPort = smtp.smtpPort,
                AuthenticationNeeded = smtp.bAuthNeeded,
                SslEnabled = smtp.sslEnabled,
                Password = smtp.smtpPassword,
                UserName = smtp.smtpUser,
                UseCramMd5Authentication = smtp.cramMD5
            });
            Assert.IsType(cramMd5 ? typeof(ActiveUpEmailSenderService) : typeof(BuiltInEmailSenderService), service);
            var emailMessage = new EmailMessage { Sender = new EmailAddress(cimek.feladoEFJ) };
            emailMessage.To.Add(EmailCimManager.EMAIL_CIMZETT_TESZTEMAIL);
            emailMessage.Cc.Add(cimek.feladoEFJ);
            emailMessage.Body = Lokalizacio.Instance.GetUIString("TESZT_SZOVEG");
            emailMessage.Subject = Lokalizacio.Instance.GetUIString("TESZT");

            var level = Kornyezet.UjLevelek(1, () => service.SendMail(emailMessage)).Single();

            Assert.Equal(new[] { "efj@ceg.test" }, Kornyezet.Cimek(level.From));
            Assert.Equal(new[] { EmailCimManager.EMAIL_CIMZETT_TESZTEMAIL }, Kornyezet.Cimek(level.To));
            Assert.Equal(new[] { "efj@ceg.test" }, Kornyezet.Cimek(level.Cc));
            Assert.Equal(emailMessage.Subject, level.Subject);
            Assert.Equal(emailMessage.Body, level.TextBody.Trim());
        }

        /// <summary>
        /// The test mail with the screen's values as entered (CreateEmailSenderService): SSL ticked, no authentication. The
        /// receiver offers no STARTTLS, so the mail is refused instead of going unencrypted.
        /// </summary>
        [Fact]
        public void G2_teszt_level_ssl_azonositas_nelkul_sem_megy_titkositatlanul()
        {
            var service = EmailSenderServiceFactory.Create(new SmtpSettings { ServerName = "127.0.0.1", SmtpPort = Kornyezet.Smtp.Port, SslEnabled = true });
            var emailMessage = new EmailMessage { Sender = new EmailAddress("efj@ceg.test"), Subject = "Teszt", Body = "Teszt" };
            emailMessage.To.Add(EmailCimManager.EMAIL_CIMZETT_TESZTEMAIL);

            Assert.Throws<System.Net.Mail.SmtpException>(() => service.SendMail(emailMessage));
        }
    }
}
