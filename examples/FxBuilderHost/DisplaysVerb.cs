using System.IO;
using System.Xml;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 065 DisplaysInterop: Initialize with FX Builder's database; Create opens the display editor on a new display of
        /// the model when the application has none; Load opens the editor on the application's display (or the one just
        /// created); Save gives the display back with its statistics; Compile, with the application points' references,
        /// gives the display area and its log. Writes the display XML, the hex and the logs beside it.
        /// </summary>
        private static int Displays(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            string apd = File.ReadAllText(args[0]);
            XmlDocument app = InteropApplication(args[0]);
            XmlNode display = app.SelectSingleNode("/*/Displays/Display");

            JALBERIO.FX.Interop.Displays.DisplaysInterop displays = new JALBERIO.FX.Interop.Displays.DisplaysInterop();
            displays.Initialize(DatabasePath());
            string displayXml = display != null ? display.OuterXml : displays.Create("MUI", "1.0", apd, 0);
            if (displayXml.Length == 0)
                return 1;
            displayXml = displays.Load(displayXml, apd);
            File.WriteAllText(args[1], displayXml);

            displayXml = displays.Save(displayXml, apd);
            File.WriteAllText(Path.ChangeExtension(args[1], ".statistics.txt"), displays.GetStatisticLog());

            string hex = displays.Compile(displayXml, apd, ApplicationPoints(app).OuterXml, "GUUID", true);
            File.WriteAllText(args[2], hex);
            File.WriteAllText(Path.ChangeExtension(args[2], ".log"), displays.GetCompileLog(0));
            return 0;
        }
    }
}
