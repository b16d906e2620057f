/*
 * Tests the file-system catalogue against a throw-away folder tree built on disk. Each test gets
 * its own temp directory, and Dispose removes it. The first test lays out one category,
 * application and skin as folders. It reads them back and installs two zipped packages through
 * Add. It then checks the files, the install log and the update event, and builds a fresh
 * catalogue from the same root. The second test checks that a package whose manifest names an
 * application path climbing out of the root is rejected before anything is written.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Threading;
using JALBERIO.Catalogue;
using Xunit;
using FSCatalogue = JALBERIO.Catalogue.FS.Catalogue;

namespace Catalogue.Tests
{
    public class FSCatalogueTests : IDisposable
    {
        /// <summary>
        /// A new GUID per instance keeps runs apart; xUnit builds a new instance for each test, so
        /// both tests get separate folders.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "CatalogueTests_" + Guid.NewGuid().ToString("N"));
        readonly string root;

        public FSCatalogueTests()
        {
            root = Path.Combine(dir, "Catalogue");
            Directory.CreateDirectory(root);
        }

        /// <summary>
        /// Recursive delete, because the tests leave nested skin folders, zip packages and the
        /// install log under this directory.
        /// </summary>
        public void Dispose() { Directory.Delete(dir, true); }

        /// <summary>
        /// Builds the manifest XML the catalogue reads: category, application, a skin block whose
        /// serial is "S-" plus the skin name, and a binding whose programID/applID pair is what the
        /// catalogue indexer looks up.
        /// </summary>
        static string Manifest(string category, string application, string skin, string programID, string applID)
        {
            return "<manifest><version>1.0</version><author>Jalberio</author><culture>en-US</culture>" +
                   "<appcategory>" + category + "</appcategory><application>" + application + "</application>" +
                   "<skin><serial>S-" + skin + "</serial><name>" + skin + "</name><description>d</description><revision>1</revision></skin>" +
                   "<binding programID=\"" + programID + "\" applID=\"" + applID + "\"/></manifest>";
        }

        static void Write(string path, string text)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, text);
        }

        /// <summary>
        /// The arguments come in pairs of entry name and entry text, so index i is a name and i + 1
        /// its content; each entry is written as UTF-8 into a new zip under the test directory.
        /// </summary>
        string Package(string name, params string[] entriesAndTexts)
        {
            string file = Path.Combine(dir, name);
            using (ZipArchive zip = new ZipArchive(File.Create(file), ZipArchiveMode.Create))
                for (int i = 0; i < entriesAndTexts.Length; i += 2)
                    using (StreamWriter w = new StreamWriter(zip.CreateEntry(entriesAndTexts[i]).Open(), Encoding.UTF8))
                        w.Write(entriesAndTexts[i + 1]);
            return file;
        }

        [Fact]
        public void ReadsTheCatalogueFolderAndAddsAPackage()
        {
            // The folder names carry prefixes; the assertions below expect "cat_Boiler" to yield
            // the category name "Boiler" and "ORD#001Calc" to yield the application ID "Calc".
            string app = Path.Combine(root, "cat_Boiler", "ORD#001Calc");
            Write(Path.Combine(app, "Calc.pdf"), "spec");
            Write(Path.Combine(app, "Skins", "Blue", "Blue.skc"), "skin");
            Write(Path.Combine(app, "Skins", "Blue", "manifest.mf"), Manifest("Boiler", "Calc", "Blue", "P1", "A1"));
            // A skin folder with no .skc file; Assert.Single below passes only if the reader skips
            // it and keeps just "Blue".
            Write(Path.Combine(app, "Skins", "Broken", "readme.txt"), "no skc here");

            FSCatalogue catalogue = new FSCatalogue(root);
            ICategory boiler = catalogue.Categories[0];
            Assert.Equal(1, catalogue.Categories.Count);
            Assert.Equal("Boiler", boiler.Name);
            IApplication calc = boiler.Applications[0];
            Assert.Equal("Calc", calc.ApplicationID);
            ISkin blue = Assert.Single(calc.Skins.Cast<ISkin>());
            Assert.Equal(new[] { "Blue", "Calc", "Boiler" }, new[] { blue.Name, blue.Model, blue.Category.Name });
            Assert.EndsWith("Blue.skc", blue.Medias[EMediaSubType.SKIN_COMPILED][0].FullPath);
            // The PDF in the application folder becomes the skin's documentation file; both sides
            // are normalised with GetFullPath so relative and absolute forms compare equal.
            Assert.Equal(Path.GetFullPath(Path.Combine(app, "Calc.pdf")), Path.GetFullPath(blue.DocumentationFile));
            // The indexer returns a list for a programID/applID pair, and an unmatched pair gives
            // an empty list rather than null.
            Assert.Same(blue, catalogue["P1", "A1"][0]);
            Assert.Equal(0, catalogue["P1", "other"].Count);

            // The event may be raised on another thread, so the test waits on a handle instead of
            // checking a flag straight after Add.
            ManualResetEvent updated = new ManualResetEvent(false);
            catalogue.CatalogueUpdated += delegate { updated.Set(); };
            // The package holds the manifest and the .apt template at its root and the skin files
            // under "Skin/", including a nested "img" folder.
            string package = Package("Green.dbe",
                "manifest.mf", Manifest("Boiler", "Calc", "Green", "P2", "A2"),
                "Calc.apt", "template",
                "Skin/Green.skc", "green skin",
                "Skin/img/Green.png", "png");
            catalogue.Add(package);

            // After Add, the "Skin/" contents sit under Skins/<skin name> inside the existing
            // ORD#001Calc folder. The manifest is copied beside them, and the template goes into
            // the application folder itself.
            string green = Path.Combine(app, "Skins", "Green");
            Assert.Equal("green skin", File.ReadAllText(Path.Combine(green, "Green.skc")));
            Assert.Equal("png", File.ReadAllText(Path.Combine(green, "img", "Green.png")));
            Assert.Contains("<name>Green</name>", File.ReadAllText(Path.Combine(green, "manifest.mf")));
            Assert.Equal("template", File.ReadAllText(Path.Combine(app, "Calc.apt")));
            // Add must remove its Temp staging folder and must not create a second application
            // folder named only "Calc".
            Assert.False(Directory.Exists(Path.Combine(root, "Temp")));
            Assert.False(Directory.Exists(Path.Combine(root, "cat_Boiler", "Calc")));
            // The log gains one line per successful install, so it holds exactly one line here and
            // two after the Red package.
            string log = Assert.Single(File.ReadAllLines(Path.Combine(root, "InstallLog.txt")));
            Assert.Contains("'" + package + "' package installation succesfully completed", log);
            Assert.True(updated.WaitOne(10000), "CatalogueUpdated was not raised");

            // This package names a new category and application, so Add has to create them as well
            // as the skin.
            catalogue.Add(Package("Red.dbe", "manifest.mf", Manifest("Fan Coil", "Fcu", "Red", "P3", "A3"), "Skin/Red.skc", "red"));
            Assert.Equal(2, File.ReadAllLines(Path.Combine(root, "InstallLog.txt")).Length);

            // A new instance over the same root proves the installed packages persist on disk:
            // Blue, Green and Red give three skins in total.
            FSCatalogue reread = new FSCatalogue(root);
            Assert.Equal("Green", reread["P2", "A2"][0].Name);
            ISkin red = reread["P3", "A3"][0];
            Assert.Equal(new[] { "Red", "Fcu", "Fan Coil" }, new[] { red.Name, red.Model, red.Category.Name });
            Assert.Equal(3, reread.Skins.Count);
        }

        [Fact]
        public void APackageWhoseManifestPointsOutsideTheCatalogueIsRefused()
        {
            FSCatalogue catalogue = new FSCatalogue(root);
            // The application name @"..\..\Evil" would climb out of the catalogue root once
            // combined with the category folder.
            string package = Package("Evil.dbe", "manifest.mf", Manifest("Boiler", @"..\..\Evil", "X", "P", "A"), "Skin/X.skc", "x");

            // The IOException must be thrown before extraction or logging: no Evil folder appears
            // beside the root and no InstallLog.txt is created.
            Assert.Contains("lies outside", Assert.Throws<IOException>(() => catalogue.Add(package)).Message);
            Assert.False(Directory.Exists(Path.Combine(dir, "Evil")));
            Assert.False(File.Exists(Path.Combine(root, "InstallLog.txt")));
        }
    }
}
