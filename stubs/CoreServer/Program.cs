// Stand-in for the Core service: starts CoreService on net.tcp and serves until Ctrl+C or the process is killed.
// Usage: CoreServer.exe [address or port] [data file]
//   address defaults to net.tcp://127.0.0.1:20051/RenroVo/Core (a bare port number means that address on
//   the port); the data file defaults to CoreData.xml beside the program.
using System;
using System.IO;
using System.Threading;

namespace CoreServer
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            string address = args.Length > 0 ? args[0] : CoreService.DefaultAddress;
            if (int.TryParse(address, out int port)) address = CoreService.AddressForPort(port);
            string dataFile = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CoreData.xml");

            var service = new CoreService(CoreData.Load(dataFile));
            var host = service.Open(address);
            Console.WriteLine("Core stand-in listening on {0} with data from {1}", address, dataFile);

            var stop = new ManualResetEvent(false);
            Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
            stop.WaitOne();
            host.Abort();
            return 0;
        }
    }
}
