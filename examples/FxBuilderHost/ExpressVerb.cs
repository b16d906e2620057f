using System;
using System.IO;
using JALBERIO.FX.Interop.ExpressPlusLoader;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 066 ExpressPlusLoader: Initialize with FX Builder's database, the template catalogue and the unit system,
        /// then LaunchAppFromTemplate (the express wizard) on a catalogue template and its skin into the output folder;
        /// or, with "select" and a templates folder, LaunchExpress with the application models: the application
        /// selector (067), whose template goes on to the wizard. Writes the status and the application file that
        /// come back, into the output folder when there is one; or the message of the error the call fails with (FX
        /// Builder gets it as the COM error's description).
        /// </summary>
        private static int Express(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            ExpressPlusLoader loader = new ExpressPlusLoader();
            IExpressResult result;
            try
            {
                if (args[0] == "select")
                {
                    loader.Initialize(DatabasePath(), Path.GetFullPath(args[1]), "SI");
                    result = loader.LaunchExpress(Path.Combine(DatabasePath(), "Configurations", "ApplicationModels.xml"), Path.GetFullPath(args[2]));
                }
                else
                {
                    string template = Path.GetFullPath(args[0]);
                    string skin = args[1] == "-" ? "" : Path.GetFullPath(args[1]);
                    loader.Initialize(DatabasePath(), Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(template))), "SI");
                    result = loader.LaunchAppFromTemplate(template, skin, Path.GetFullPath(args[2]), null);
                }
            }
            catch (ExpressProxyException e)
            {
                Console.Error.WriteLine(e.Message);
                return 1;
            }

            AppFromTemplateResult app = result as AppFromTemplateResult;
            if (Directory.Exists(args[2]))
                File.WriteAllText(Path.Combine(args[2], "express-result.txt"), result.Status + " " + (app == null ? "" : app.ApplicationFile));
            return result.Status;
        }
    }
}
