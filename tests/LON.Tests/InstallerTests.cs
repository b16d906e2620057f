/*
 * Runs the installer's entry point in-process with the CustomInstaller assembly as the first
 * argument, once to install and once with "/uninstall", then checks the files it leaves. The
 * install test makes a temporary root the current directory, holding the shipped catalog, and puts
 * two add-on folders beside the test assembly: one listed in files.lst, one empty. The uninstall
 * test points ApplicationData at a temporary folder. Each test restores the process-wide state it
 * changes in its finally block.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using CommGalvoZoExpress;
using Xunit;

namespace LON.Tests
{
    public class InstallerTests
    {
        /// <summary>The setup's custom action on 012, through the example that plays the setup.</summary>
        static void Setup(params string[] parameters)
        {
            // Main gets the assembly path first, then any switches, and must return 0 for the run
            // to count as passing.
            Assert.Equal(0, InstallerHost.Program.Main(new[] { typeof(CustomInstaller).Assembly.Location }.Concat(parameters).ToArray()));
        }

        [Fact]
        public void InstallImportsTheCatalogAddOnsBesideTheProgram()
        {
            // Mono has no Program Files folder: the installer's catalog, JALBERIO\LON\Types, is taken relative to the
            // current directory, where the setup has put the catalog the program ships.
            Assert.Equal("", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles));
            // The current directory is process-wide, so it is saved here and restored in finally.
            string oldDirectory = Environment.CurrentDirectory;
            // The "N" format gives 32 hex digits without dashes, so each run gets its own root
            // folder.
            string root = Path.Combine(Path.GetTempPath(), "LonInstall_" + Guid.NewGuid().ToString("N"));
            string types = Path.Combine(root, "JALBERIO", "LON", "Types");
            Directory.CreateDirectory(types);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "LON", "Types", "LDRF.CAT"), Path.Combine(types, "LDRF.CAT"));
            // the setup puts the add-ons in CatalogAddOns beside the program; a folder without files.lst is skipped
            string addOns = Path.Combine(Path.GetDirectoryName(typeof(CustomInstaller).Assembly.Location), "CatalogAddOns");
            // True only when this test creates CatalogAddOns; cleanup then deletes the whole
            // folder, otherwise only the two subfolders made here.
            bool ownAddOns = !Directory.Exists(addOns);
            // The "_empty" folder gets no files.lst, so the installer is expected to skip it.
            string addOn = Path.Combine(addOns, "MD20_" + Guid.NewGuid().ToString("N")), empty = addOn + "_empty";
            Directory.CreateDirectory(addOn);
            Directory.CreateDirectory(empty);
            File.WriteAllText(Path.Combine(addOn, "md20.xml"), "<catalog><type program=\"90000A5014050401\" kind=\"nv\" index=\"1\" name=\"UNVT_mode\">" +
                "<field name=\"mode\" type=\"Enum\" offset=\"0\" size=\"1\" min=\"0\" max=\"1\"><enum value=\"0\" name=\"AUTO\" /><enum value=\"1\" name=\"MANUAL\" /></field></type></catalog>");
            File.WriteAllText(Path.Combine(addOn, "files.lst"), "md20.xml\n");
            // the catalog path the installer's network manager sets is shared by the process's value converters
            PropertyInfo converterCatalog = typeof(JALBERIO.Network.LON.LoomWrapper.LoomClient).Assembly
                .GetType("JALBERIO.Network.LON.LoomWrapper.NLXSynchroValue").GetProperty("CatalogPath");
            // Setup changes this static property for the whole process, so the old value is kept
            // and restored in finally.
            object oldCatalog = converterCatalog.GetValue(null);
            try
            {
                // Must come before Setup, because the installer resolves its catalog folder
                // against the current directory.
                Environment.CurrentDirectory = root;
                Setup();

                Assert.True(File.Exists(Path.Combine(types, "md20.xml")));
                // Loads the catalog from Types and checks that the program ID declared in md20.xml
                // is now known.
                using (NLX.Converter catalog = new NLX.Converter(types, "LDRF.CAT"))
                    Assert.True(catalog.IsAKnownProgramIDScope("90000A5014050401", 3));
            }
            finally
            {
                Environment.CurrentDirectory = oldDirectory;
                converterCatalog.SetValue(null, oldCatalog);
                if (ownAddOns)
                    Directory.Delete(addOns, true);
                else
                {
                    Directory.Delete(addOn, true);
                    Directory.Delete(empty, true);
                }
                Directory.Delete(root, true);
            }
        }

        [Fact]
        public void UninstallRemovesTheUsersServicePinFolderOnly()
        {
            // Mono reads the user's ApplicationData folder from XDG_CONFIG_HOME on every call.
            string oldConfig = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
            // A GUID-named folder under temp stands in for the user's ApplicationData.
            string appData = Path.Combine(Path.GetTempPath(), "LonAppData_" + Guid.NewGuid().ToString("N"));
            string own = Path.Combine(appData, "CommGalvoZoExpress"), other = Path.Combine(appData, "OtherProgram");
            Directory.CreateDirectory(Path.Combine(own, "old"));
            Directory.CreateDirectory(other);
            File.WriteAllText(Path.Combine(own, "ServicePin_04a1b2c3d401.txt"), "pressed");
            string readOnly = Path.Combine(own, "old", "ServicePin_05f0e1d2c3b4.txt");
            File.WriteAllText(readOnly, "pressed");
            // The read-only file sits in a subfolder, so the uninstall must remove nested and
            // read-only files too.
            File.SetAttributes(readOnly, FileAttributes.ReadOnly);
            try
            {
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData);
                // Confirms the redirect works before uninstalling, so the real user's folder is
                // never touched.
                Assert.Equal(appData, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData));

                Setup("/uninstall");
                Assert.False(Directory.Exists(own));
                // A sibling program's folder must survive the uninstall.
                Assert.True(Directory.Exists(other));

                // a second uninstall finds nothing to remove
                Setup("/uninstall");
            }
            finally
            {
                // Setting the old value back also covers the case where the variable was unset,
                // since setting null removes it.
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", oldConfig);
                Directory.Delete(appData, true);
            }
        }
    }
}
