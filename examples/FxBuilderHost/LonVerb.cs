using System;
using System.IO;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 070 WrapperPlugInLON: Initialize with the application's device, unit system and FX Builder's database,
        /// IsDeviceSupported for the device (an empty profile is written for a device it refuses), LaunchPlugIn (mode
        /// selection for a new profile, then the LON profile editor) with the application and its LON profile (none,
        /// or a profile file), then SynchronizePlugIn, IsValid, GenerateDocumentation, CompilePlugIn and GenerateXIF
        /// on what comes back. Writes the profile, the documentation, the compiled table and the XIF
        /// (with its _UCPTS.XML) beside the output name.
        /// </summary>
        private static int Lon(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            System.Xml.XmlDocument app = new System.Xml.XmlDocument();
            app.XmlResolver = null;
            app.Load(args[0]);
            string apd = app.OuterXml;
            string profile = args[1] == "-" ? "" : File.ReadAllText(args[1]);

            JALBERIO.FX.Interop.LON.WrapperPlugInLON lon = new JALBERIO.FX.Interop.LON.WrapperPlugInLON();
            string device = app.SelectSingleNode("/*/Device").InnerText;
            lon.Initialize(ref device, app.SelectSingleNode("/*/UnitSystem") == null ? "SI" : app.SelectSingleNode("/*/UnitSystem").InnerText,
                DatabasePath());
            if (!lon.IsDeviceSupported(app.SelectSingleNode("/*/Device").InnerText))
            {
                File.WriteAllText(args[2], "");
                Console.Error.WriteLine("IsDeviceSupported: the LON profile does not support " + app.SelectSingleNode("/*/Device").InnerText);
                return 1;
            }
            lon.LaunchPlugIn(apd, ref profile);
            bool synchronized = false;
            lon.SynchronizePlugIn(apd, ref profile, ref synchronized);
            File.WriteAllText(args[2], profile);
            string reason = "";
            if (profile == "" || !lon.IsValid(apd, profile, ref reason))
                return 1;

            lon.GenerateDocumentation(apd, profile, Path.ChangeExtension(args[2], ".doc"));
            string compiled = "";
            lon.CompilePlugIn(apd, profile, ref compiled);
            File.WriteAllText(Path.ChangeExtension(args[2], ".hex"), compiled + "\n");
            lon.GenerateXIF(apd, ref profile, Path.ChangeExtension(args[2], ".xif"));
            File.WriteAllText(args[2], profile);
            return 0;
        }
    }
}
