// Stand-in for the GeoServer (another program, not in this repository): a console program that serves the
// launcher's calls on the port given (clients on this machine use 127.0.0.1) from Data/GeoServer.xml.
//   GeoServer.exe [port (default 13020)] [data file (default Data/GeoServer.xml beside the program)]
using System;
using System.IO;
using System.Threading;

namespace GeoServer
{
    public static class Program
    {
        public const int DefaultPort = 13020;

        public static int Main(string[] args)
        {
            var port = DefaultPort;
            if (args.Length > 0 && (!int.TryParse(args[0], out port) || port < 1 || port > 65535))
            {
                Console.Error.WriteLine("usage: GeoServer.exe [port] [data file]");
                return 2;
            }
            var dataFile = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "GeoServer.xml");

            var server = GeoServerStandIn.FromDataFile(dataFile, TimeSpan.FromSeconds(5));
            server.Start(port);
            Console.WriteLine($"GeoServer stand-in listening on port {port} (data: {dataFile}); Ctrl+C stops it.");

            var stop = new ManualResetEventSlim();
            Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
            stop.Wait();
            server.Stop();
            return 0;
        }
    }
}
