using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration.Install;
using System.IO;
using System.Reflection;

namespace InstallerHost
{
    /// <summary>
    /// Plays the setup's part for the custom actions of an assembly: creates each RunInstaller(true) class, gives it
    /// the parameters as its context, installs and commits them all (or uninstalls them).
    /// Usage: InstallerHost &lt;assembly&gt; [/key=value ...] [/uninstall]
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.Error.WriteLine("InstallerHost <assembly> [/key=value ...] [/uninstall]");
                return 2;
            }
            // The installers read their settings from the assembly's configuration file, as the program does: where one
            // lies beside the assembly, they run in a domain of their own that has it.
            string assembly = Path.GetFullPath(args[0]), config = assembly + ".config";
            if (File.Exists(config) && config != AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
            {
                AppDomainSetup setup = new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(assembly), ConfigurationFile = config };
                return AppDomain.CreateDomain(Path.GetFileName(assembly), null, setup).ExecuteAssembly(typeof(Program).Assembly.Location, args);
            }
            InstallContext context = new InstallContext();
            bool uninstall = false;
            for (int i = 1; i < args.Length; i++)
            {
                string arg = args[i].TrimStart('/');
                int equals = arg.IndexOf('=');
                if (equals < 0)
                    uninstall |= arg.Equals("uninstall", StringComparison.OrdinalIgnoreCase);
                else
                    context.Parameters[arg.Substring(0, equals)] = arg.Substring(equals + 1);
            }

            List<Installer> installers = new List<Installer>();
            foreach (Type type in Assembly.LoadFrom(assembly).GetExportedTypes())
            {
                RunInstallerAttribute run = (RunInstallerAttribute)Attribute.GetCustomAttribute(type, typeof(RunInstallerAttribute));
                if (run != null && run.RunInstaller && type.IsSubclassOf(typeof(Installer)))
                {
                    Installer installer = (Installer)Activator.CreateInstance(type);
                    installer.Context = context;
                    installers.Add(installer);
                }
            }
            Hashtable state = new Hashtable();
            try
            {
                if (uninstall)
                    RunSteps(installers, state, "OnBeforeUninstall", "Uninstall", "OnAfterUninstall");
                else
                {
                    RunSteps(installers, state, "OnBeforeInstall", "Install", "OnAfterInstall");
                    RunSteps(installers, state, "OnCommitting", "Commit", "OnCommitted");
                }
            }
            catch (TargetInvocationException e)
            {
                Console.Error.WriteLine(e.InnerException);
                return 1;
            }
            Console.WriteLine("{0} installer(s) {1}.", installers.Count, uninstall ? "uninstalled" : "installed and committed");
            return 0;
        }

        /// <summary>
        /// Runs the steps on every installer. The Before/After events are raised here, as Windows' Installer base
        /// raises them around Install, Commit and Uninstall (Mono's base raises none).
        /// </summary>
        private static void RunSteps(List<Installer> installers, IDictionary state, params string[] steps)
        {
            foreach (Installer installer in installers)
                foreach (string step in steps)
                    typeof(Installer).GetMethod(step, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic)
                        .Invoke(installer, new object[] { state });
        }
    }
}
