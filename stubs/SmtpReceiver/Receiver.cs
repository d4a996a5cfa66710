// Replacement for the outside SMTP server (a stand-in): accepts mail on 127.0.0.1 with or without AUTH (LOGIN and
// CRAM-MD5, checked against the user and password it was given; no AUTH is offered when none was given) and stores
// each message, as received, in the folder as <time>-<n>.eml, headed by Return-Path and X-Envelope-To lines.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;

namespace SmtpReceiver
{
    public sealed class Receiver : IDisposable
    {
        // Latin-1 maps every byte to one char, so the message is stored byte for byte.
        private static readonly Encoding Latin1 = Encoding.GetEncoding("ISO-8859-1");
        private readonly TcpListener _listener;
        private readonly string _folder;
        private readonly string _user;
        private readonly string _password;
        private int _counter;

        public Receiver(int port, string folder, string user, string password)
        {
            _listener = new TcpListener(IPAddress.Loopback, port);
            _folder = folder;
            _user = user;
            _password = password;
        }

        public int Port
        {
            get { return ((IPEndPoint)_listener.LocalEndpoint).Port; }
        }

        public void Start()
        {
            Directory.CreateDirectory(_folder);
            _listener.Start();
            new Thread(AcceptLoop) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            _listener.Stop();
        }

        private void AcceptLoop()
        {
            try
            {
                while (true)
                {
                    var client = _listener.AcceptTcpClient();
                    new Thread(() => Serve(client)) { IsBackground = true }.Start();
                }
            }
            catch (SocketException)
            {
                // The listener was stopped.
            }
            catch (ObjectDisposedException)
            {
            }
        }

        private void Serve(TcpClient client)
        {
            try
            {
                using (client)
                using (var stream = client.GetStream())
                {
                    var reader = new StreamReader(stream, Latin1);
                    var writer = new StreamWriter(stream, Latin1) { NewLine = "\r\n", AutoFlush = true };
                    Session(reader, writer);
                }
            }
            catch (IOException)
            {
                // The client went away.
            }
        }

        private void Session(StreamReader reader, StreamWriter writer)
        {
            string from = null;
            var recipients = new List<string>();
            writer.WriteLine("220 localhost SMTP receiver ready");
            string line;
            while ((line = reader.ReadLine()) != null)
            {
                var space = line.IndexOf(' ');
                var verb = (space < 0 ? line : line.Substring(0, space)).ToUpperInvariant();
                var argument = space < 0 ? string.Empty : line.Substring(space + 1).Trim();
                switch (verb)
                {
                    case "EHLO":
                        writer.WriteLine("250-localhost");
                        writer.WriteLine("250-8BITMIME");
                        if (_user != null)
                        {
                            writer.WriteLine("250-AUTH LOGIN CRAM-MD5");
                        }
                        writer.WriteLine("250 OK");
                        break;
                    case "HELO":
                        writer.WriteLine("250 localhost");
                        break;
                    case "AUTH":
                        writer.WriteLine(Authenticate(argument, reader, writer));
                        break;
                    // A MAIL sent while a transaction is already open just replaces the sender and
                    // drops the recipients, whereas a standard SMTP server rejects such a nested
                    // MAIL with 503.
                    case "MAIL":
                        from = Path(argument);
                        recipients.Clear();
                        writer.WriteLine("250 OK");
                        break;
                    case "RCPT":
                        if (from == null)
                        {
                            writer.WriteLine("503 MAIL first");
                            break;
                        }
                        recipients.Add(Path(argument));
                        writer.WriteLine("250 OK");
                        break;
                    case "DATA":
                        if (recipients.Count == 0)
                        {
                            writer.WriteLine("503 RCPT first");
                            break;
                        }
                        writer.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                        var file = Store(from, recipients, ReadData(reader));
                        Console.WriteLine("Stored {0}", file);
                        writer.WriteLine("250 OK");
                        from = null;
                        recipients.Clear();
                        break;
                    case "RSET":
                        from = null;
                        recipients.Clear();
                        writer.WriteLine("250 OK");
                        break;
                    case "NOOP":
                        writer.WriteLine("250 OK");
                        break;
                    case "QUIT":
                        writer.WriteLine("221 Bye");
                        return;
                    default:
                        writer.WriteLine("502 Command not implemented");
                        break;
                }
            }
        }

        private string Authenticate(string argument, StreamReader reader, StreamWriter writer)
        {
            if (_user == null)
            {
                return "502 AUTH not offered";
            }
            var parts = argument.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            var mechanism = parts.Length > 0 ? parts[0].ToUpperInvariant() : string.Empty;
            bool valid;
            if (mechanism == "LOGIN")
            {
                var user = parts.Length > 1 ? parts[1] : Challenge("Username:", reader, writer);
                var password = user == null ? null : Challenge("Password:", reader, writer);
                if (password == null)
                {
                    return "501 Authentication cancelled";
                }
                valid = Decode(user) == _user && Decode(password) == _password;
            }
            else if (mechanism == "CRAM-MD5")
            {
                var challenge = string.Format("<{0}.{1}@localhost>", Guid.NewGuid().ToString("N"), DateTime.UtcNow.Ticks);
                var response = Challenge(challenge, reader, writer);
                if (response == null)
                {
                    return "501 Authentication cancelled";
                }
                string digest;
                using (var hmac = new HMACMD5(Encoding.UTF8.GetBytes(_password)))
                {
                    digest = BitConverter.ToString(hmac.ComputeHash(Encoding.ASCII.GetBytes(challenge))).Replace("-", string.Empty).ToLowerInvariant();
                }
                valid = Decode(response) == _user + " " + digest;
            }
            else
            {
                return "504 Unrecognized authentication type";
            }
            return valid ? "235 2.7.0 Authentication successful" : "535 5.7.8 Authentication credentials invalid";
        }

        /// <summary>Sends a 334 challenge (base64) and gives the client's answer, or null if it cancelled with "*".</summary>
        private static string Challenge(string text, StreamReader reader, StreamWriter writer)
        {
            writer.WriteLine("334 " + Convert.ToBase64String(Encoding.UTF8.GetBytes(text)));
            var answer = reader.ReadLine();
            return answer == null || answer.Trim() == "*" ? null : answer.Trim();
        }

        private static string Decode(string base64)
        {
            try
            {
                return Encoding.UTF8.GetString(Convert.FromBase64String(base64));
            }
            catch (FormatException)
            {
                return null;
            }
        }

        /// <summary>The address in "FROM:&lt;a@b&gt; SIZE=1" or "TO:&lt;a@b&gt;".</summary>
        private static string Path(string argument)
        {
            var start = argument.IndexOf('<');
            var end = argument.IndexOf('>');
            if (start >= 0 && end > start)
            {
                return argument.Substring(start + 1, end - start - 1);
            }
            var colon = argument.IndexOf(':');
            return argument.Substring(colon + 1).Trim();
        }

        /// <summary>Reads the lines up to the lone ".", undoing the dot-stuffing.</summary>
        private static string ReadData(StreamReader reader)
        {
            var data = new StringBuilder();
            string line;
            while ((line = reader.ReadLine()) != null && line != ".")
            {
                data.Append(line.StartsWith(".") ? line.Substring(1) : line).Append("\r\n");
            }
            return data.ToString();
        }

        /// <summary>Written under a temporary name and then renamed, so that a finished .eml is never seen half written.</summary>
        private string Store(string from, List<string> recipients, string data)
        {
            var name = string.Format("{0:yyyyMMdd-HHmmss-fff}-{1}", DateTime.Now, Interlocked.Increment(ref _counter));
            var temporary = System.IO.Path.Combine(_folder, name + ".tmp");
            var file = System.IO.Path.Combine(_folder, name + ".eml");
            var header = string.Format("Return-Path: <{0}>\r\nX-Envelope-To: {1}\r\n", from, string.Join(", ", recipients));
            File.WriteAllText(temporary, header + data, Latin1);
            File.Move(temporary, file);
            return file;
        }
    }
}
