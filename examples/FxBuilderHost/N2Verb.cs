using System;
using System.IO;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 013 WrapperPlugInN2: Initialize with the application's device, firmware, unit system and FX Builder's SNVT
        /// file, IsDeviceSupported for the device (an empty profile is written for a device it refuses), LaunchPlugIn
        /// (the N2 profile editor) with the application and its N2 profile (none, or a profile file), then
        /// SynchronizePlugIn, GeneratePRN, GenerateDocumentation and CompilePlugIn on what comes back. Writes the
        /// profile, the PRN, the documentation and the compiled tables (standard, extended) beside the output name.
        /// </summary>
        private static int N2(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            System.Xml.XmlDocument app = new System.Xml.XmlDocument();
            app.XmlResolver = null;
            app.Load(args[0]);
            string apd = app.OuterXml;
            string profile = args[1] == "-" ? "" : File.ReadAllText(args[1]);

            JALBERIO.FX.Interop.N2.WrapperPlugInN2 n2 = new JALBERIO.FX.Interop.N2.WrapperPlugInN2();
            n2.Initialize(app.SelectSingleNode("/*/Device").InnerText, app.SelectSingleNode("/*/FWVersion").InnerText,
                app.SelectSingleNode("/*/UnitSystem") == null ? "SI" : app.SelectSingleNode("/*/UnitSystem").InnerText,
                Path.Combine(DatabasePath(), "Types", "SNVTs.xml"));
            if (!n2.IsDeviceSupported(app.SelectSingleNode("/*/Device").InnerText))
            {
                File.WriteAllText(args[2], "");
                Console.Error.WriteLine("IsDeviceSupported: the N2 profile does not support " + app.SelectSingleNode("/*/Device").InnerText);
                return 1;
            }
            n2.LaunchPlugIn(apd, ref profile);
            bool synchronized = false;
            n2.SynchronizePlugIn(apd, ref profile, ref synchronized);
            File.WriteAllText(args[2], profile);
            if (profile == "")
                return 1;

            n2.GeneratePRN(apd, profile, Path.ChangeExtension(args[2], ".prn"));
            n2.GenerateDocumentation(apd, profile, Path.ChangeExtension(args[2], ".doc"));
            string standard = "", extended = "";
            n2.CompilePlugIn(apd, profile, ref standard, ref extended);
            File.WriteAllText(Path.ChangeExtension(args[2], ".hex"), standard + "\n" + extended + "\n");
            return 0;
        }
    }
}
