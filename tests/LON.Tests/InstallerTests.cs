using System;
using System.Collections;
using System.Configuration.Install;
using System.IO;
using System.Reflection;
using CommGalvoZoExpress;
using Xunit;

namespace LON.Tests
{
    public class InstallerTests
    {
        /// <summary>
        /// Plays installutil's uninstall as Windows runs it: Installer.Uninstall raises BeforeUninstall and
        /// AfterUninstall through the protected OnBeforeUninstall/OnAfterUninstall (Mono's Uninstall raises neither).
        /// </summary>
        static void Uninstall(Installer installer)
        {
            installer.Context = new InstallContext();
            Hashtable savedState = new Hashtable();
            foreach (string step in new[] { "OnBeforeUninstall", "OnAfterUninstall" })
                typeof(Installer).GetMethod(step, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(installer, new object[] { savedState });
        }

        [Fact]
        public void UninstallRemovesTheUsersServicePinFolderOnly()
        {
            // Mono reads the user's ApplicationData folder from XDG_CONFIG_HOME on every call.
            string oldConfig = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
            string appData = Path.Combine(Path.GetTempPath(), "LonAppData_" + Guid.NewGuid().ToString("N"));
            string own = Path.Combine(appData, "CommGalvoZoExpress"), other = Path.Combine(appData, "OtherProgram");
            Directory.CreateDirectory(Path.Combine(own, "old"));
            Directory.CreateDirectory(other);
            File.WriteAllText(Path.Combine(own, "ServicePin_04a1b2c3d401.txt"), "pressed");
            string readOnly = Path.Combine(own, "old", "ServicePin_05f0e1d2c3b4.txt");
            File.WriteAllText(readOnly, "pressed");
            File.SetAttributes(readOnly, FileAttributes.ReadOnly);
            try
            {
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData);
                Assert.Equal(appData, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData));

                using (CustomInstaller installer = new CustomInstaller())
                    Uninstall(installer);
                Assert.False(Directory.Exists(own));
                Assert.True(Directory.Exists(other));

                // a second uninstall finds nothing to remove
                using (CustomInstaller installer = new CustomInstaller())
                    Uninstall(installer);
            }
            finally
            {
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", oldConfig);
                Directory.Delete(appData, true);
            }
        }
    }
}
