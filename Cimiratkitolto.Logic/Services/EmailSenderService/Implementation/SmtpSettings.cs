/*
 * A plain settings holder for reaching an SMTP server: host, port, credentials, and flags for
 * authentication, SSL and CRAM-MD5, with no logic of its own.
 */
namespace Cimiratkitolto.Logic.Services.EmailSenderService.Implementation
{
    public class SmtpSettings
    {
        public string ServerName { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public bool AuthenticationNeeded { get; set; }
        public int SmtpPort { get; set; }
        public bool SslEnabled { get; set; }
        public bool UseCramMd5Authentication { get; set; }
    }
}
