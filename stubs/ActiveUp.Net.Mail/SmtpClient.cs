// Stand-in for ActiveUp.Net.Mail.SmtpClient: the SMTP dialogue steps that ActiveUpEmailSenderService calls, handed on
// to MailKit's SmtpClient. MailKit does greeting, EHLO (HELO when EHLO is refused) and STARTTLS in one Connect, so
// Connect/ConnectSsl, Ehlo/Helo, Command("STARTTLS") and DoSslHandShake only record the choices, and the connection is
// opened at the first step that needs the server (Authenticate or MailFrom).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using ActiveUp.Net.Security;
using MailKit.Security;
using MimeKit;
using MailKitSmtpClient = MailKit.Net.Smtp.SmtpClient;

namespace ActiveUp.Net.Mail
{
    public enum SaslMechanism
    {
        CramMd5,
        Login
    }

    public class SmtpClient : IDisposable
    {
        private readonly MailKitSmtpClient _client = new MailKitSmtpClient();
        private readonly List<MailboxAddress> _recipients = new List<MailboxAddress>();
        private string _host;
        private int _port;
        private SecureSocketOptions _socketOptions;
        private MailboxAddress _sender;

        public void Connect(string host, int port)
        {
            _host = host;
            _port = port;
            _socketOptions = SecureSocketOptions.None;
        }

        /// <summary>TLS from the first byte (implicit TLS).</summary>
        public void ConnectSsl(string host, int port)
        {
            _host = host;
            _port = port;
            _socketOptions = SecureSocketOptions.SslOnConnect;
        }

        public void Ehlo(string domain)
        {
            _client.LocalDomain = domain;
        }

        public void Helo(string domain)
        {
            _client.LocalDomain = domain;
        }

        /// <summary>Only STARTTLS is sent this way; it is done by MailKit when the connection opens.</summary>
        public void Command(string command, int expectedResponseCode)
        {
            if (!string.Equals(command, "STARTTLS", StringComparison.OrdinalIgnoreCase))
            {
                throw new NotSupportedException("Command " + command);
            }
            if (_socketOptions == SecureSocketOptions.None)
            {
                _socketOptions = SecureSocketOptions.StartTls;
            }
        }

        /// <summary>The server certificate is checked by the handshake's callback; no client certificate is offered.</summary>
        public void DoSslHandShake(SslHandShake sslHandShake)
        {
            _client.ServerCertificateValidationCallback = sslHandShake.ServerCertificateValidationCallback;
        }

        public void Authenticate(string username, string password, SaslMechanism mechanism)
        {
            EnsureConnected();
            var credentials = new NetworkCredential(username, password);
            if (mechanism == SaslMechanism.CramMd5)
            {
                _client.Authenticate(new SaslMechanismCramMd5(credentials));
            }
            else
            {
                _client.Authenticate(new SaslMechanismLogin(credentials));
            }
        }

        public void MailFrom(Address address)
        {
            EnsureConnected();
            _sender = new MailboxAddress(string.Empty, address.Email);
            _recipients.Clear();
        }

        public void RcptTo(AddressCollection addresses)
        {
            _recipients.AddRange(addresses.Select(a => new MailboxAddress(string.Empty, a.Email)));
        }

        /// <summary>Sends the MIME text to the envelope's sender and recipients.</summary>
        public void Data(string data)
        {
            MimeMessage message;
            using (var stream = new MemoryStream(Encoding.UTF8.GetBytes(data)))
            {
                message = MimeMessage.Load(stream);
            }
            _client.Send(message, _sender, _recipients);
        }

        public void Disconnect()
        {
            if (_client.IsConnected)
            {
                _client.Disconnect(true);
            }
        }

        public void Dispose()
        {
            _client.Dispose();
        }

        private void EnsureConnected()
        {
            if (!_client.IsConnected)
            {
                _client.Connect(_host, _port, _socketOptions);
            }
        }
    }
}
