using System;
using System.IO;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 004 ApdConversionManager: Init with FX Builder's database, then LaunchConverter on the output, a copy of the
        /// application (the converter's window asks the protocol of its profile, the backup and the device, and converts
        /// the file in place). Prints and returns what LaunchConverter returns.
        /// </summary>
        private static int ApdConvert(string[] args)
        {
            if (args.Length < 2)
                return Usage();
            File.Copy(args[0], args[1], true);
            ApdConverterInterop.ApdConversionManager converter = new ApdConverterInterop.ApdConversionManager();
            converter.Init(DatabasePath());
            int result = converter.LaunchConverter(Path.GetFullPath(args[1]));
            Console.WriteLine((ApdConverterInterop.FormResult)result);
            return result;
        }

        /// <summary>
        /// 024 InteropAPDDeconverter: SNVTFile of FX Builder's database, then ConvertToOldProfileFormat of the
        /// application; writes the profile in the format before 4.0 that comes back, or the message of the error the
        /// call fails with (FX Builder gets it as the COM error's description).
        /// </summary>
        private static int ApdDeconvert(string[] args)
        {
            if (args.Length < 2)
                return Usage();
            JALBERIO.FX.Deconverter.Interop.InteropAPDDeconverter deconverter = new JALBERIO.FX.Deconverter.Interop.InteropAPDDeconverter();
            deconverter.SNVTFile = Path.Combine(DatabasePath(), "Types", "SNVTs.xml");
            try
            {
                File.WriteAllText(args[1], deconverter.ConvertToOldProfileFormat(Path.GetFullPath(args[0])));
                return 0;
            }
            catch (Exception e)
            {
                File.WriteAllText(args[1], e.Message);
                Console.Error.WriteLine(e.Message);
                return 1;
            }
        }

        /// <summary>
        /// 002 GwConverterServer over FX Builder's database: ConvertNewGWApdFormat on the output, a copy of the
        /// application, rewrites its old gateway objects in place and moves their devices to GatewayDevices.
        /// </summary>
        private static int GatewayConvert(string[] args)
        {
            if (args.Length < 2)
                return Usage();
            File.Copy(args[0], args[1], true);
            new ApdGatewayConverter.GwConverterServer(DatabasePath()).ConvertNewGWApdFormat(Path.GetFullPath(args[1]));
            return 0;
        }
    }
}
