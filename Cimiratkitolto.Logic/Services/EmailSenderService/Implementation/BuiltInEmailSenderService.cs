/*
 * Sends an EmailMessage through System.Net.Mail. Configure stores the settings and refuses
 * CRAM-MD5. SendMail checks the input, composes a MailMessage, installs a certificate callback and
 * sends through a client built from the settings. The client stays in _smtpClient only while it is
 * sending, which makes a second concurrent send throw and lets Cancel dispose the client from
 * another thread.
 */
using System;
using System.IO;
using System.Net.Mail;
using Cimiratkitolto.Logic.Services.EmailSenderService.Definition;
using Cimiratkitolto.Model;
using System.Security.Cryptography.X509Certificates;

namespace Cimiratkitolto.Logic.Services.EmailSenderService.Implementation
{
    /// <summary>
    /// Sends mail with System.Net.Mail; CRAM-MD5 is refused in Configure.
    /// </summary>
    public class BuiltInEmailSenderService : IEmailSenderService
    {
        /// <summary>
        /// Null until Configure succeeds; CheckParameters refuses to compose a message while it is
        /// null.
        /// </summary>
        private SmtpSettings _smtpSettings;
        /// <summary>
        /// Non-null only during a send; SendMail treats a non-null value as a send in progress.
        /// </summary>
        private SmtpClient _smtpClient;

        public void Configure(SmtpSettings smtpSettings)
        {
            if (smtpSettings == null)
            {
                throw new ArgumentNullException("smtpSettings");
            }
            if (smtpSettings.UseCramMd5Authentication)
            {
                // Refused at once, so a configuration that needs CRAM-MD5 fails at Configure and
                // not at the first send.
                throw new NotSupportedException("CramMD5 authentication mode is not supported.");
            }
            _smtpSettings = smtpSettings;
        }

        public void SendMail(EmailMessage emailMessage)
        {
            lock (this)
            {
                // A second send while one is running throws instead of waiting.
                if (_smtpClient != null)
                {
                    throw new ApplicationException("Mail sending in progress..");
                }

                // Reset before composing, so a Cancel from an earlier send does not carry over.
                IsCancelled = false;

                // Composing comes before the callback and the client are set up, so invalid input
                // throws before the process-wide callback is changed.
                MailMessage message = ComposeMailMessage(emailMessage);

                // This callback is process-wide and affects every HTTPS/SSL connection in the
                // application.
                System.Net.ServicePointManager.ServerCertificateValidationCallback = ValidateServerCertificate;
                try
                {
                    // The client is stored in the field inside the using, so Cancel can reach and
                    // dispose it while Send is blocked.
                    using (_smtpClient = CreateSmtpClient())
                    {
                        _smtpClient.Send(message);
                    }
                }
                finally
                {
                    // Cleared in finally, so the next SendMail is not refused as in progress,
                    // whether the send succeeded, failed or was cancelled.
                    _smtpClient = null;
                }
            }
        }
        /// <summary>
        /// Set by every call to Cancel, even when nothing is being sent; reset at the start of each
        /// SendMail.
        /// </summary>
        public bool IsCancelled { get; private set; }

        public void Cancel()
        {
            try
            {
                IsCancelled = true;
                // Any exception from disposing is ignored, and the field is cleared in every case.
                _smtpClient?.Dispose();
            }
            catch (Exception)
            {
            }
            finally
            {
                _smtpClient = null;
            }
        }

        private SmtpClient CreateSmtpClient()
        {
            // Port 0 means the client's default port.
            SmtpClient smtpClient = _smtpSettings.SmtpPort == 0
                ? new SmtpClient(_smtpSettings.ServerName)
                : new SmtpClient(_smtpSettings.ServerName, _smtpSettings.SmtpPort);

            // SSL follows its setting, with or without credentials.
            smtpClient.EnableSsl = _smtpSettings.SslEnabled;
            // Credentials are attached only when authentication is needed; otherwise UserName and
            // Password are not used.
            if (_smtpSettings.AuthenticationNeeded)
            {
                smtpClient.Credentials = new System.Net.NetworkCredential(_smtpSettings.UserName, _smtpSettings.Password);
            }

            return smtpClient;
        }

        private MailMessage ComposeMailMessage(EmailMessage emailMessage)
        {
            CheckParameters(emailMessage);

            // The subject is copied as it is, unlike the ActiveUp sender, which builds an encoded
            // word itself.
            var message = new MailMessage
            {
                Subject = emailMessage.Subject
            };

            ComposeRecipients(emailMessage, message);
            ComposeBody(emailMessage, message);
            ComposeAttachments(emailMessage, message);

            return message;
        }

        private bool ValidateServerCertificate(object sender, X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors sslpolicyerrors)
        {
            // Accepts the server only with no policy errors; for example, a name mismatch or an
            // untrusted chain rejects it.
            return sslpolicyerrors == System.Net.Security.SslPolicyErrors.None;
        }

        private void CheckParameters(EmailMessage emailMessage)
        {
            if (_smtpSettings == null)
            {
                throw new ApplicationException("You must cofingure the service before use the SendMail function.");
            }

            if (emailMessage == null)
            {
                throw new ArgumentNullException("emailMessage");
            }

            if (emailMessage.Sender == null)
            {
                throw new ArgumentNullException("emailMessage.Sender");
            }

            if (emailMessage.Sender.Address == null)
            {
                throw new ArgumentNullException("emailMessage.Sender.Address");
            }
        }

        private void ComposeAttachments(EmailMessage emailMessage, MailMessage message)
        {
            foreach (var emailAttachment in emailMessage.Attachments)
            {
                // Unlike the ActiveUp sender, a null AttachmentData is not replaced, and the
                // MemoryStream constructor throws ArgumentNullException for it.
                message.Attachments.Add(new Attachment(new MemoryStream(emailAttachment.AttachmentData), emailAttachment.FileName));
            }
        }

        private void ComposeRecipients(EmailMessage emailMessage, MailMessage message)
        {
            // From and Sender get the same address and display name, built the same way.
            message.From =
                string.IsNullOrWhiteSpace(emailMessage.Sender.DisplayName)
                    ? new MailAddress(emailMessage.Sender.Address)
                    : new MailAddress(emailMessage.Sender.Address, emailMessage.Sender.DisplayName);

            message.Sender =
                string.IsNullOrWhiteSpace(emailMessage.Sender.DisplayName)
                     ? new MailAddress(emailMessage.Sender.Address)
                     : new MailAddress(emailMessage.Sender.Address, emailMessage.Sender.DisplayName);

            // To must not be null. A blank display name gives a bare MailAddress, and Cc and Bcc
            // below follow the same rule.
            foreach (var emailAddress in emailMessage.To)
            {
                message.To.Add
                (
                    string.IsNullOrWhiteSpace(emailAddress.DisplayName)
                        ? new MailAddress(emailAddress.Address)
                        : new MailAddress(emailAddress.Address, emailAddress.DisplayName)
                );
            }

            if (emailMessage.Cc != null)
            {
                foreach (var emailAddress in emailMessage.Cc)
                {
                    message.CC.Add
                    (
                        string.IsNullOrWhiteSpace(emailAddress.DisplayName)
                            ? new MailAddress(emailAddress.Address)
                            : new MailAddress(emailAddress.Address, emailAddress.DisplayName)
                    );
                }
            }

            if (emailMessage.Bcc != null)
            {
                foreach (var emailAddress in emailMessage.Bcc)
                {
                    message.Bcc.Add
                    (
                        string.IsNullOrWhiteSpace(emailAddress.DisplayName)
                            ? new MailAddress(emailAddress.Address)
                            : new MailAddress(emailAddress.Address, emailAddress.DisplayName)
                    );
                }
            }
        }

        private void ComposeBody(EmailMessage emailMessage, MailMessage message)
        {
            message.IsBodyHtml = emailMessage.IsBodyHtml;
            // An HTML body that is empty or whitespace is sent as plain Body, with IsBodyHtml
            // still set.
            if (message.IsBodyHtml && !string.IsNullOrWhiteSpace(emailMessage.Body))
            {
                var extractor = new HtmlImageEmbeddedContentExtractor();
                var output = extractor.Extract(emailMessage.Body);

                // The encoding argument is null, and the media type comes from the extractor's
                // output.
                var htmlBody = AlternateView
                    .CreateAlternateViewFromString(output.HtmlContent, null, output.MediaType);

                foreach (var item in output.EmbeddedContents)
                {
                    // Each extracted image becomes a LinkedResource with its content id, so the
                    // HTML can refer to it by that id.
                    htmlBody.LinkedResources.Add(new LinkedResource(item.ContentStream, item.ContentType) { ContentId = item.ContentId });
                }
                message.AlternateViews.Add(htmlBody);
            }
            else
            {
                // Non-HTML bodies and blank HTML bodies go straight into Body.
                message.Body = emailMessage.Body;
            }
        }
    }
}
