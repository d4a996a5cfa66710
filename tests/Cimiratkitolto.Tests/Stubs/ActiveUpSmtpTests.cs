// Sends through the ActiveUp stand-in with CRAM-MD5, in the steps ActiveUpEmailSenderService takes, to the SMTP
// receiver started here on a free loopback port, and reads the .eml that lands.
using System;
using System.IO;
using System.Linq;
using System.Text;
using ActiveUp.Net.Common.Extensions.Parameters;
using ActiveUp.Net.Mail;
using MimeKit;
using Xunit;
using SmtpClient = ActiveUp.Net.Mail.SmtpClient;

namespace Cimiratkitolto.Tests.Stubs
{
    public class ActiveUpSmtpTests
    {
        /// <summary>
        /// Builds one message with a UTF-8 subject, sender name and body, an attachment and three
        /// kinds of recipient. It sends the message through SmtpClient to a local Receiver and
        /// returns the .eml files the receiver wrote to a fresh folder.
        /// </summary>
        private static string[] Send(string password, SaslMechanism mechanism, bool html)
        {
            var folder = Path.Combine(Path.GetTempPath(), "smtp-" + Guid.NewGuid().ToString("N"));
            // Port 0 lets the receiver take a free port, which is read back from Port. The
            // receiver is given this user and password to check logins against.
            using (var receiver = new SmtpReceiver.Receiver(0, folder, "user@example.test", "s3cret"))
            {
                receiver.Start();
                var message = new Message();
                message.Subject = Codec.RFC2047Encode("Tesztüzenet ÁRVÍZTŰRŐ", "utf-8");
                // The display name is wrapped by hand as an RFC 2047 Q encoded-word around the
                // quoted-printable text.
                message.From = new Address("sender@example.test", string.Format("=?utf-8?Q?{0}?=", Codec.ToQuotedPrintable("Feladó Kft.", "utf-8")));
                message.To.Add(new Address("to@example.test"));
                message.Cc.Add(new Address("cc@example.test"));
                message.Bcc.Add(new Address("bcc@example.test"));
                message.IsHtml = html;
                var body = new MimeBody(html ? BodyFormat.Html : BodyFormat.Text)
                {
                    Text = html ? "<p>Árvíztűrő tükörfúrógép</p>" : "Árvíztűrő tükörfúrógép",
                    ContentTransferEncoding = html ? ContentTransferEncoding.QuotedPrintable : ContentTransferEncoding.Base64,
                    Charset = "utf-8",
                };
                // Each mode sets just one body part.
                if (html) message.BodyHtml = body; else message.BodyText = body;
                message.Attachments.Add(Encoding.ASCII.GetBytes("<efj/>"), "efj.xml");
                message.CheckBuiltMimePartTree();

                using (var client = new SmtpClient())
                {
                    client.Connect("127.0.0.1", receiver.Port);
                    client.Ehlo("localhost");
                    client.Authenticate("user@example.test", password, mechanism);
                    client.MailFrom(message.From);
                    // All three lists, Bcc included, are given as envelope recipients. The test
                    // finds the Bcc address in the stored file's X-Envelope-To header.
                    client.RcptTo(message.To);
                    client.RcptTo(message.Cc);
                    client.RcptTo(message.Bcc);
                    // The HTML message is serialized with LF line ends and 8-bit quoted-printable,
                    // while the text message uses the defaults.
                    client.Data(html ? message.ToMimeString(makeLinesCrlf: false, qp8Bit: true) : message.ToMimeString());
                    client.Disconnect();
                }
                // The folder is read before the receiver is disposed.
                return Directory.GetFiles(folder, "*.eml");
            }
        }

        [Theory]
        [InlineData(SaslMechanism.CramMd5, false)]
        [InlineData(SaslMechanism.Login, true)]
        public void Message_lands_as_eml_with_recipients_subject_body_and_attachment(SaslMechanism mechanism, bool html)
        {
            // The cases pair CRAM-MD5 with a base64 text body and LOGIN with a quoted-printable
            // HTML body.
            var files = Send("s3cret", mechanism, html);

            var eml = MimeMessage.Load(Assert.Single(files));
            Assert.Equal("Tesztüzenet ÁRVÍZTŰRŐ", eml.Subject);
            Assert.Equal("Feladó Kft.", eml.From.Mailboxes.Single().Name);
            Assert.Equal("to@example.test", eml.To.Mailboxes.Single().Address);
            Assert.Equal("cc@example.test", eml.Cc.Mailboxes.Single().Address);
            Assert.Contains("bcc@example.test", eml.Headers["X-Envelope-To"]);
            Assert.Contains("Árvíztűrő tükörfúrógép", html ? eml.HtmlBody : eml.TextBody);
            var attachment = (MimeKit.MimePart)eml.Attachments.Single();
            Assert.Equal("efj.xml", attachment.FileName);
        }

        [Fact]
        public void Wrong_password_is_refused()
        {
            // The failed authentication surfaces as an exception out of Send, and any exception
            // type passes.
            Assert.ThrowsAny<Exception>(() => Send("wrong", SaslMechanism.CramMd5, false));
        }
    }
}
