using System.IO;
using System.Xml;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 014 CompilersInterop: SetDBPath with FX Builder's database, then CompileExtendedArea with the application
        /// and its point references (no N2 table). Writes the extended application XML.
        /// </summary>
        private static int Compilers(string[] args)
        {
            if (args.Length < 2)
                return Usage();
            XmlDocument app = InteropApplication(args[0]);
            app.DocumentElement.AppendChild(app.ImportNode(ApplicationPoints(app), true));
            app.DocumentElement.AppendChild(app.CreateElement("DevicePoints"));

            JALBERIO.FX.Interop.Compilers.CompilersInterop compilers = new JALBERIO.FX.Interop.Compilers.CompilersInterop();
            compilers.SetDBPath(DatabasePath());
            File.WriteAllText(args[1], compilers.CompileExtendedArea(app.OuterXml, ""));
            return 0;
        }
    }
}
