/*
 * Turns an EmailMessage into an ActiveUp Message and delivers it by driving the SMTP dialogue step
 * by step. Configure must run first to store the SmtpSettings. SendMail then checks the input,
 * fills in the subject, addresses, body and attachments, and hands the message and settings to
 * Send. Send creates one SmtpClient per call and keeps it in _currentSmtpClient for the length of
 * the send, so Cancel on another thread can dispose it and set IsCancelled. The subject and
 * display names are written as utf-8 encoded words before the message is serialised.
 */
using ActiveUp.Net.Common.Extensions.Parameters;
using ActiveUp.Net.Mail;
using ActiveUp.Net.Security;
using Cimiratkitolto.Logic.Services.EmailSenderService.Definition;
using Cimiratkitolto.Model;
using System;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using SmtpClient = ActiveUp.Net.Mail.SmtpClient;

namespace Cimiratkitolto.Logic.Services.EmailSenderService.Implementation
{
    /// <summary>
    /// Sends mail through ActiveUp, used for CRAM-MD5 authentication, which the built-in client
    /// lacks.
    /// </summary>
    public class ActiveUpEmailSenderService : IEmailSenderService
    {
        /// <summary>
        /// Null until Configure succeeds; CheckParameters refuses every send while it is still
        /// null.
        /// </summary>
        private SmtpSettings _smtpSettings;
        /// <summary>
        /// Non-null only while Send is inside its try block; Cancel reads it to find the connection
        /// to dispose.
        /// </summary>
        private SmtpClient _currentSmtpClient;

        /// <summary>
        /// Replaces any earlier settings without checking the individual values such as server name
        /// or port.
        /// </summary>
        public void Configure(SmtpSettings smtpSettings)
        {
            if (smtpSettings == null)
            {
                throw new ArgumentNullException("smtpSettings");
            }
            _smtpSettings = smtpSettings;
        }

        public void SendMail(EmailMessage emailMessage)
        {
            // Sends are serialised per instance, because _currentSmtpClient holds a single
            // connection for Cancel.
            lock (this)
            {
                // Runs before anything is built, so an unconfigured service or a message without a
                // sender address fails before any connection is opened.
                CheckParameters(emailMessage);

                var message = new Message();
                // BodyName of UTF-8 is "utf-8", the charset label used in every encoded word that
                // ComposeSubject and ComposeRecipients produce.
                string charset = Encoding.UTF8.BodyName;

                ComposeSubject(emailMessage, message, charset);
                ComposeRecipients(emailMessage, message, charset);
                ComposeBody(emailMessage, message);
                ComposeAttachments(emailMessage, message);

                // With SSL the plain connection is upgraded by STARTTLS after the greeting rather
                // than opened as TLS; both branches use the configured port unchanged.
                if (_smtpSettings.SslEnabled)
                {
                    // The certificate is accepted only with no policy errors; no client
                    // certificate is offered.
                    var sslHanshake = new SslHandShake(_smtpSettings.ServerName)
                    {
                        ServerCertificateValidationCallback = (RemoteCertificateValidationCallback)((sender, certificate, chain, errors) => errors == SslPolicyErrors.None),
                        ClientCertificateSelectionCallback = (LocalCertificateSelectionCallback)((sender1, targetHost, localCertificates, remoteCertificate, acceptableIssuers) => null)

                    };
                    // CRAM-MD5 is chosen when the setting asks for it, otherwise LOGIN; the branch
                    // below makes the same choice.
                    Send
                    (
                        message,
                        _smtpSettings.ServerName,
                        _smtpSettings.SmtpPort,
                        _smtpSettings.UserName,
                        _smtpSettings.Password,
                        _smtpSettings.UseCramMd5Authentication ? SaslMechanism.CramMd5 : SaslMechanism.Login,
                        true,
                        sslHanshake
                    );
                    // Stops the plain branch below from sending the message a second time.
                    return;
                }
                // Without SSL no STARTTLS is issued, so the handshake argument is null and never
                // read.
                Send
                (
                     message,
                    _smtpSettings.ServerName,
                    _smtpSettings.SmtpPort,
                    _smtpSettings.UserName,
                    _smtpSettings.Password,
                    _smtpSettings.UseCramMd5Authentication ? SaslMechanism.CramMd5 : SaslMechanism.Login,
                    false,
                    null
                );
            }
        }

        /// <summary>
        /// Order follows the SMTP dialogue: connect, greet, optional STARTTLS, authenticate,
        /// envelope, data.
        /// </summary>
        private void Send
        (
            Message message,
            string host,
            int port,
            string username,
            string password,
            SaslMechanism mechanism,
            bool useSslAuthentication,
            SslHandShake sslHandShake
        )
        {
            try
            {
                // Reset at the start of every send, so a flag left by an earlier Cancel does not
                // carry over.
                IsCancelled = false;

                message.CheckBuiltMimePartTree();
                // The client is also stored in the field so that Cancel on another thread can
                // dispose it mid-send.
                using (var smtpClient = _currentSmtpClient = new SmtpClient())
                {
                    _currentSmtpClient.Connect(host, port);

                    // Falls back to HELO when the server rejects EHLO.
                    try
                    {
                        _currentSmtpClient.Ehlo(Dns.GetHostName());
                    }
                    catch
                    {
                        // Any exception from EHLO leads here, not only a rejection reply; if HELO
                        // also fails, the exception leaves Send.
                        _currentSmtpClient.Helo(Dns.GetHostName());
                    }

                    if (useSslAuthentication)
                    {
                        // STARTTLS must get reply 220 before the handshake starts.
                        _currentSmtpClient.Command("STARTTLS", 220);
                        // The handshake built in SendMail is used when given; otherwise a new one
                        // is created for the host name.
                        var sslHanshake = sslHandShake ?? new SslHandShake(host);
                        _currentSmtpClient.DoSslHandShake(sslHanshake);
                    }

                    // Authentication comes after the handshake, so with SSL the credentials are
                    // sent only once TLS is set up.
                    _currentSmtpClient.Authenticate(username, password, mechanism);
                    // Uses the From address for the envelope, or Sender when From is empty.
                    _currentSmtpClient.MailFrom(message.From.Email != String.Empty ? message.From : message.Sender);
                    // Envelope recipients are added as whole lists, To first, then Cc, then Bcc.
                    _currentSmtpClient.RcptTo(message.To);
                    _currentSmtpClient.RcptTo(message.Cc);
                    _currentSmtpClient.RcptTo(message.Bcc);
                    string messageString;
                    if (message.IsHtml)
                    {
                        // Quoted-printable HTML bodies are serialised with 8-bit QP and without
                        // forcing CRLF line endings.
                        messageString = message.BodyHtml.ContentTransferEncoding == ContentTransferEncoding.QuotedPrintable
                            ? message.ToMimeString(makeLinesCrlf: false, qp8Bit: true)
                            : message.ToMimeString();
                    }
                    else
                    {
                        // Plain-text bodies, which ComposeBody marks as Base64, use the default
                        // serialisation.
                        messageString = message.ToMimeString();
                    }
                    // DATA carries the whole serialised message as one string.
                    _currentSmtpClient.Data(messageString);
                    // Ends the session before the using block disposes the client.
                    _currentSmtpClient.Disconnect();
                }
            }
            finally
            {
                // Cleared in finally, so once the send has finished or failed, Cancel finds
                // nothing to dispose.
                _currentSmtpClient = null;
            }
        }

        /// <summary>
        /// Becomes true only when Cancel finds a live client; the next Send resets it to false.
        /// </summary>
        public bool IsCancelled { get; private set; }

        /// <summary>
        /// Cancels by disposing the live connection, making the running send fail; errors from
        /// disposing are ignored.
        /// </summary>
        public void Cancel()
        {
            // With no send in progress Cancel does nothing, and IsCancelled keeps its previous
            // value.
            if (_currentSmtpClient == null)
            {
                return;
            }

            try
            {
                IsCancelled = true;
                // The field is read again through ?., so nothing is disposed if Send has cleared
                // it in the meantime.
                _currentSmtpClient?.Dispose();
            }
            catch (Exception)
            {
            }
        }

        private static void ComposeSubject(EmailMessage emailMessage, Message message, string charset)
        {
            // RFC 2047 encoding with the utf-8 charset lets a non-ASCII subject travel in the
            // header.
            message.Subject = Codec.RFC2047Encode(emailMessage.Subject, charset);
        }

        /// <summary>
        /// Checks run in order: settings, message, sender, sender address, and the first failure
        /// throws. Recipients, display names and body are not checked.
        /// </summary>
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

        private void ComposeAttachments(EmailMessage emailMessage, Message message)
        {
            // Attachments is enumerated without a null check, so the message must supply a
            // collection, even an empty one.
            foreach (EmailAttachment emailAttachment in emailMessage.Attachments)
            {
                var fileName = emailAttachment.FileName ?? string.Empty;
                // A null file name or null data becomes an empty name or a zero-length attachment.
                var data = emailAttachment.AttachmentData ?? new byte[0];
                message.Attachments.Add(data, fileName);
            }
        }

        private void ComposeRecipients(EmailMessage emailMessage, Message message, string charset)
        {
            // A blank display name gives a bare address; otherwise the name is wrapped as a Q
            // encoded word.
            if (String.IsNullOrWhiteSpace(emailMessage.Sender.DisplayName))
            {
                message.From = new Address(emailMessage.Sender.Address);
            }
            else
            {
                string encodedDisplayName = EncodeToQuoatedPrintable(emailMessage.Sender.DisplayName, charset);
                message.From = new Address(emailMessage.Sender.Address, encodedDisplayName);
            }

            // To is enumerated without a null check, unlike Cc and Bcc below, which may be null
            // and then add no recipients.
            foreach (EmailAddress emailAddress in emailMessage.To)
            {
                Address address;
                if (String.IsNullOrWhiteSpace(emailAddress.DisplayName))
                {
                    address = new Address(emailAddress.Address);
                }
                else
                {
                    string encodedDisplayName = EncodeToQuoatedPrintable(emailAddress.DisplayName, charset);
                    address = new Address(emailAddress.Address, encodedDisplayName);
                }

                message.To.Add(address);
            }

            if (emailMessage.Cc != null)
            {
                foreach (EmailAddress emailAddress in emailMessage.Cc)
                {
                    Address address;
                    if (String.IsNullOrWhiteSpace(emailAddress.DisplayName))
                    {
                        address = new Address(emailAddress.Address);
                    }
                    else
                    {
                        string encodedDisplayName = EncodeToQuoatedPrintable(emailAddress.DisplayName, charset);
                        address = new Address(emailAddress.Address, encodedDisplayName);
                    }

                    message.Cc.Add(address);
                }
            }

            if (emailMessage.Bcc != null)
            {
                foreach (EmailAddress emailAddress in emailMessage.Bcc)
                {
                    Address address;
                    if (String.IsNullOrWhiteSpace(emailAddress.DisplayName))
                    {
                        address = new Address(emailAddress.Address);
                    }
                    else
                    {
                        string encodedDisplayName = EncodeToQuoatedPrintable(emailAddress.DisplayName, charset);
                        address = new Address(emailAddress.Address, encodedDisplayName);
                    }

                    message.Bcc.Add(address);
                }
            }
        }

        /// <summary>
        /// Builds an RFC 2047 encoded word, e.g. charset "utf-8" and "Ab" give "=?utf-8?Q?Ab?=".
        /// </summary>
        private static string EncodeToQuoatedPrintable(string input, string charset)
        {
            return string.Format("=?{0}?Q?{1}?=", charset, Codec.ToQuotedPrintable(input, charset));
        }

        /// <summary>
        /// HTML bodies have inline images extracted into embedded parts referenced by content id.
        /// </summary>
        private void ComposeBody(EmailMessage emailMessage, Message message)
        {
            // HTML bodies go out quoted-printable and plain text as Base64, both labelled utf-8.
            if (emailMessage.IsBodyHtml)
            {
                var extractor = new HtmlImageEmbeddedContentExtractor();
                // Extract returns the rewritten HTML together with the image data it pulled out;
                // only the rewritten HTML becomes the body text.
                var output = extractor.Extract(emailMessage.Body);

                message.IsHtml = true;
                message.BodyHtml = new MimeBody(BodyFormat.Html)
                {
                    Text = output.HtmlContent,
                    ContentTransferEncoding = ContentTransferEncoding.QuotedPrintable,
                    Charset = "utf-8",
                    Format = BodyFormat.Html,
                };

                foreach (var item in output.EmbeddedContents)
                {
                    // Each part carries the extracted bytes, content id and content type, so the
                    // rewritten HTML can refer to it by id.
                    var part = new MimePart(item.ContentStream.ToArray(), item.ContentId, null, item.ContentType, null);
                    message.EmbeddedObjects.Add(part);
                }
            }
            else
            {
                message.IsHtml = false;
                message.BodyText = new MimeBody(BodyFormat.Text)
                {
                    Text = emailMessage.Body,
                    ContentTransferEncoding = ContentTransferEncoding.Base64,
                    Charset = "utf-8",
                    Format = BodyFormat.Text
                };
            }
        }
    }
}
