// Stand-in for an N2 bus with three devices, started beside FX CommPro N2 (see README).
using System;
using System.IO;

namespace N2Bus
{
    internal static class Program
    {
        /// <summary>
        /// "N2Bus [port]" serves the bus until Enter. "N2Bus --run Program.exe [args]" serves it
        /// while it runs the program in this process (the pseudo-terminal's modem lines are only
        /// provided in-process), in its own application domain with the program's .config.
        /// </summary>
        [STAThread]
        private static int Main(string[] args)
        {
            if (args.Length >= 2 && args[0] == "--run")
            {
                string program = Path.GetFullPath(args[1]);
                string[] programArgs = new string[args.Length - 2];
                Array.Copy(args, 2, programArgs, 0, programArgs.Length);
                using (N2BusStandIn bus = new N2BusStandIn(N2BusModel.CreateDefault()))
                {
                    AppDomainSetup setup = new AppDomainSetup();
                    setup.ApplicationBase = Path.GetDirectoryName(program);
                    setup.ConfigurationFile = program + ".config";
                    AppDomain domain = AppDomain.CreateDomain(Path.GetFileNameWithoutExtension(program), null, setup);
                    return domain.ExecuteAssembly(program, programArgs);
                }
            }
            string port = args.Length > 0 ? args[0] : N2BusStandIn.DEFAULT_PORT;
            using (N2BusStandIn bus = new N2BusStandIn(N2BusModel.CreateDefault(), port))
            {
                Console.WriteLine("N2 bus on " + bus.PortName + " (FX15 at 1, FX VMA at 2, third-party device at 3); Enter ends it.");
                Console.ReadLine();
            }
            return 0;
        }
    }
}
