/*
 * Runs the installer classes of two setup assemblies through the example installer host, inside a
 * temporary target folder. One test checks that the setup manager rewrites the language of every
 * culture setting in a local settings file. The other builds a zipped package and checks that the
 * install helper imports it into a catalogue folder and logs the result.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml;
using JALBERIO.Catalogue.CatalogueManager;
using Xunit;

namespace SmallPrograms.Tests
{
    public class InstallerTests : IDisposable
    {
        /// <summary>
        /// Unique per test instance and deleted with its contents in Dispose.
        /// </summary>
        readonly string target = Path.Combine(Path.GetTempPath(), "installer_" + Guid.NewGuid().ToString("N"));

        public InstallerTests()
        {
            Directory.CreateDirectory(target);
        }

        public void Dispose()
        {
            Directory.Delete(target, true);
        }

        /// <summary>
        /// The setup runs the assembly's installers with its parameters, through the example host.
        /// </summary>
        static void RunInstallers(Assembly assembly, params string[] parameters)
        {
            // The host takes the assembly path first, then the installer parameters; an exit code
            // of 0 is required.
            Assert.Equal(0, InstallerHost.Program.Main(new[] { assembly.Location }.Concat(parameters).ToArray()));
        }

        [Fact]
        public void SetupManagerWritesTheChosenLanguageIntoEveryCultureSetting()
        {
            string settings = Path.Combine(target, "Config", "LocalSettings.xml");
            Directory.CreateDirectory(Path.GetDirectoryName(settings));
            // Two culture entries around an unrelated one let the test see every match changed and
            // the other value kept.
            File.WriteAllText(settings,
                "<LocalSettings>" +
                "<LocalSetting><Name>CultureInfo</Name><Value>en-US</Value></LocalSetting>" +
                "<LocalSetting><Name>ComPort</Name><Value>COM1</Value></LocalSetting>" +
                "<LocalSetting><Name>CultureInfo</Name><Value>en-US</Value></LocalSetting>" +
                "</LocalSettings>");

            // Without a language the file stays as it is.
            RunInstallers(typeof(SetupManager.SetupManager).Assembly, "/TARGETDIR=" + target);
            Assert.Contains("<Value>en-US</Value>", File.ReadAllText(settings));

            RunInstallers(typeof(SetupManager.SetupManager).Assembly, "/TARGETDIR=" + target, "/BTN_LANGUAGE=es-ES");

            XmlDocument doc = new XmlDocument();
            doc.Load(settings);
            // Both culture entries now hold es-ES while COM1 is untouched.
            Assert.Equal(new[] { "es-ES", "COM1", "es-ES" },
                doc.SelectNodes("/LocalSettings/LocalSetting/Value").Cast<XmlNode>().Select(n => n.InnerText));
        }

        [Fact]
        public void InstallHelperImportsThePackagesOfTheSetupIntoTheCatalogue()
        {
            string packages = Path.Combine(target, "Packages");
            string catalogue = Path.Combine(target, "Catalogue");
            Directory.CreateDirectory(packages);
            Directory.CreateDirectory(catalogue);
            // The package is a zip archive with a manifest entry and the skin file under Skin/.
            using (ZipArchive zip = new ZipArchive(File.Create(Path.Combine(packages, "Green.dbe")), ZipArchiveMode.Create))
            {
                foreach (string[] entry in new[] {
                    new[] { "manifest.mf", "<manifest><version>1.0</version><author>Jalberio</author><culture>en-US</culture>" +
                        "<appcategory>Boiler</appcategory><application>Calc</application>" +
                        "<skin><serial>S-Green</serial><name>Green</name><description>d</description><revision>1</revision></skin>" +
                        "<binding programID=\"P2\" applID=\"A2\"/></manifest>" },
                    new[] { "Skin/Green.skc", "green skin" } })
                    using (StreamWriter w = new StreamWriter(zip.CreateEntry(entry[0]).Open(), Encoding.UTF8))
                        w.Write(entry[1]);
            }
            // Only names ending in dbe or cn2o are packages.
            File.WriteAllText(Path.Combine(packages, "readme.txt"), "not a package");

            // The package and catalogue paths are given relative to the target folder, as the
            // results found under it show.
            RunInstallers(typeof(InstallHelper).Assembly, "/targetdir=" + target, "/packagePath=Packages", "/dbPath=Catalogue");

            // Exactly one copy of the skin lands anywhere under the catalogue, with its content
            // unchanged.
            string skin = Assert.Single(Directory.GetFiles(catalogue, "Green.skc", SearchOption.AllDirectories));
            Assert.Equal("green skin", File.ReadAllText(skin));
            // A single log line: readme.txt was not treated as a package.
            Assert.Contains("Green.dbe' package installation succesfully completed", Assert.Single(File.ReadAllLines(Path.Combine(catalogue, "InstallLog.txt"))));
        }
    }
}
