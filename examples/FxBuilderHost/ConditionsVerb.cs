using System.IO;
using System.Xml;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 009 PluginLauncher: Initialize with FX Builder's database, LaunchPlugIn (the conditions editor) with the
        /// application's profile and its conditions (none, or a conditions file); the conditions come back when the
        /// editor is closed with Ok. Writes them to the output file.
        /// </summary>
        private static int Conditions(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            XmlDocument app = InteropApplication(args[0]);
            string conditions = args[1] == "-" ? "" : File.ReadAllText(args[1]);

            JALBERIO.FX.Interop.ConditionEditor.PluginLauncher editor = new JALBERIO.FX.Interop.ConditionEditor.PluginLauncher();
            editor.Initialize(DatabasePath());
            editor.LaunchPlugIn(app.DocumentElement.SelectSingleNode("ApplicationProfile").OuterXml, ref conditions);

            File.WriteAllText(args[2], conditions);
            return 0;
        }
    }
}
