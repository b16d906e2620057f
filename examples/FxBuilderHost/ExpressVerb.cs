using System.IO;
using JALBERIO.FX.Interop.ExpressPlusLoader;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 066 ExpressPlusLoader: Initialize with FX Builder's database, the template catalogue and the unit system,
        /// then LaunchAppFromTemplate (the express wizard) on a catalogue template and its skin into the output folder;
        /// writes the status and the application file that come back.
        /// </summary>
        private static int Express(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            string template = Path.GetFullPath(args[0]);
            string skin = args[1] == "-" ? "" : Path.GetFullPath(args[1]);
            string catalogue = Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(template)));

            ExpressPlusLoader loader = new ExpressPlusLoader();
            loader.Initialize(DatabasePath(), catalogue, "SI");
            AppFromTemplateResult result = loader.LaunchAppFromTemplate(template, skin, Path.GetFullPath(args[2]), null);

            File.WriteAllText(Path.Combine(args[2], "express-result.txt"), result.Status + " " + result.ApplicationFile);
            return result.Status;
        }
    }
}
