// Stand-in for an N2 bus with three devices, started beside FX CommPro N2 (see README).
using System;

namespace N2Bus
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            string port = args.Length > 0 ? args[0] : N2BusStandIn.DEFAULT_PORT;
            using (N2BusStandIn bus = new N2BusStandIn(N2BusModel.CreateDefault(), port))
            {
                Console.WriteLine("N2 bus on " + bus.PortName + " (FX15 at 1, FX VMA at 2, third-party device at 3); Enter ends it.");
                Console.ReadLine();
            }
        }
    }
}
