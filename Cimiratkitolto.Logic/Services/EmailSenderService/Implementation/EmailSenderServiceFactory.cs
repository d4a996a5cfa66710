/*
 * Returns an email sender already configured with the given SmtpSettings, choosing the
 * implementation from its authentication flags.
 */
using Cimiratkitolto.Logic.Services.EmailSenderService.Definition;

namespace Cimiratkitolto.Logic.Services.EmailSenderService.Implementation
{
    public static class EmailSenderServiceFactory
    {
        public static IEmailSenderService Create(SmtpSettings smtpSettings)
        {
            IEmailSenderService service;
            // Only authentication together with CRAM-MD5 selects ActiveUpEmailSenderService; any
            // other flag combination gets BuiltInEmailSenderService.
            if (smtpSettings.AuthenticationNeeded && smtpSettings.UseCramMd5Authentication)
            {
                service = new ActiveUpEmailSenderService();
            }
            else
            {
                service = new BuiltInEmailSenderService();
            }

            service.Configure(smtpSettings);
            return service;
        }
    }
}
