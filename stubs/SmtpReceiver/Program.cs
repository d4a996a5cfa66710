// Replacement for the outside SMTP server (a stand-in program): starts the receiver on 127.0.0.1.
// Usage: SmtpReceiver.exe <port> <folder> [<user> <password>]   (port 0: a free port, printed at start)
using System;
using System.Threading;

namespace SmtpReceiver
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            int port;
            if (args.Length < 2 || !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("Usage: SmtpReceiver.exe <port> <folder> [<user> <password>]");
                return 1;
            }
            var receiver = new Receiver(port, args[1], args.Length > 2 ? args[2] : null, args.Length > 3 ? args[3] : null);
            receiver.Start();
            Console.WriteLine("SMTP receiver listening on 127.0.0.1:{0}, storing into {1}", receiver.Port, args[1]);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
