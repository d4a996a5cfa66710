// Replacement for the outside update web service (a stand-in program): starts UpdateServer on 127.0.0.1.
// Usage: UpdateService.exe <port> <folder> <user> <password> [<upload folder>]
//   port 0: a free port, printed at start; upload folder (EFJ uploads): default <folder>/efj.
// Point the program at it with appSettings WebserviceUrl = http://127.0.0.1:<port>/, WebserviceAuthUsername,
// WebserviceAuthPassword (encrypted as the program keeps it) and OnLineMode = true.
using System;
using System.IO;
using System.Threading;

namespace UpdateService
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            int port;
            if (args.Length < 4 || !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("Usage: UpdateService.exe <port> <folder> <user> <password> [<upload folder>]");
                return 1;
            }
            var uploadFolder = args.Length > 4 ? args[4] : Path.Combine(args[1], "efj");
            var server = new UpdateServer(port, args[1], uploadFolder, args[2], args[3]);
            server.Start();
            Console.WriteLine("Update service listening on http://127.0.0.1:{0}/, serving {1}, EFJ uploads into {2}", server.Port, args[1], uploadFolder);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
