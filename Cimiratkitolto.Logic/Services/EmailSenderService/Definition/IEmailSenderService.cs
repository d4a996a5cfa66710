using Cimiratkitolto.Logic.Services.EmailSenderService.Implementation;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic.Services.EmailSenderService.Definition
{
    /// <summary>
    /// Az SMTP szabvány szerint email-eket kiküldő szolgáltatás interfészdefiníciója.
    /// </summary>
    public interface IEmailSenderService
    {
        /// <summary>
        /// E-mail küldéséhez szükséges paraméterek beállítása.
        /// </summary>
        /// <param name="smtpSettings">Az SMTP protokoll kezelő szolgáltatás beállítási paraméterei.</param>
        void Configure(SmtpSettings smtpSettings);

        /// <summary>
        /// Visszaadja, hogy az e-mail küldésének folyamata meg lett-e szakítva.
        /// </summary>
        bool IsCancelled { get; }

        /// <summary>
        /// Email küldése a megadott üzenet alapján,
        /// </summary>
        /// <param name="emailMessage">Az üzenettel kapcsolatos paraméterek.</param>
        void SendMail(EmailMessage emailMessage);

        /// <summary>
        /// Asks a running send to stop. IsCancelled then reports whether the sending was cut off.
        /// </summary>
        void Cancel();

    }
}
