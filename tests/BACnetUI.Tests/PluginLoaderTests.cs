/*
 * Checks that a plug-in provider, created in a separate host domain based on the test folder,
 * loads a named library, shows the plug-in found there in a domain named "Plugin AppDomain", and
 * unloads it on close or when the library has none. The marker plug-in writes its domain's name to
 * the file path the test passes with Load and returns that path from Close. The probe records the
 * provider's Unloaded event back in the test domain.
 */
using System;
using System.IO;
using System.Threading;
using JALBERIO.FXCommProBacNet.UI.PluginLoader;
using Xunit;

namespace BACnetUI.Tests
{
    /// <summary>A plug-in the provider finds in this assembly: it notes where it was shown and closed.</summary>
    public class MarkerPlugin : MarshalByRefObject, IPlugin
    {
        /// <summary>
        /// Path of the file that Show writes; Close hands it back, so the test can see the Load
        /// argument made the round trip.
        /// </summary>
        private readonly string _marker;

        public MarkerPlugin(string marker)
        {
            _marker = marker;
        }

        public event PluginCallback PluginFailed;
        public event PluginCallback PluginClosed;

        public void Show()
        {
            // The domain's friendly name shows where Show ran; the test expects "Plugin
            // AppDomain", not the host's "Host".
            File.WriteAllText(_marker, AppDomain.CurrentDomain.FriendlyName);
        }

        public void Close(out object[] retArgs)
        {
            retArgs = new object[] { _marker };
        }

        public void Close()
        {
        }
    }

    /// <summary>Hears the provider's Unloaded from the host domain.</summary>
    public class UnloadedProbe : MarshalByRefObject
    {
        /// <summary>
        /// Set through a proxy when the provider raises Unloaded, and polled by the test in its own
        /// domain.
        /// </summary>
        public bool Unloaded;

        public void OnUnloaded(object sender, EventArgs e)
        {
            Unloaded = true;
        }
    }

    public class PluginLoaderTests
    {
        // The provider finds its loader beside the host program: a host domain whose base is
        // the program folder, as for FXCommProBACnet.exe.
        private static PluginProvider NewProvider(out AppDomain host)
        {
            AppDomainSetup setup = new AppDomainSetup();
            // Trims any trailing separators and then adds one, so the base ends with exactly one
            // separator.
            setup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\') + Path.DirectorySeparatorChar;
            host = AppDomain.CreateDomain("Host", null, setup);
            return (PluginProvider)host.CreateInstanceAndUnwrap(typeof(PluginProvider).Assembly.FullName, typeof(PluginProvider).FullName);
        }

        [Fact]
        public void ProviderShowsThePluginInItsOwnDomainAndUnloadsItOnClose()
        {
            string marker = Path.Combine(Path.GetTempPath(), "BACnetUI.Tests.plugin." + Guid.NewGuid().ToString("N"));
            AppDomain host;
            PluginProvider provider = NewProvider(out host);
            try
            {
                provider.Load("BACnetUI.Tests.dll", false, marker);
                // Polls for up to 10 seconds (200 tries, 50 ms apart).
                for (int i = 0; i < 200 && !provider.PluginOpen; i++)
                    Thread.Sleep(50);

                Assert.True(provider.PluginOpen);
                Assert.Equal("Plugin AppDomain", File.ReadAllText(marker));

                object[] retArgs;
                provider.Close(out retArgs);
                Assert.Equal(new object[] { marker }, retArgs);
                Assert.False(provider.PluginOpen);
                // Once closed, loading a library that does not exist throws FileNotFoundException.
                Assert.Throws<FileNotFoundException>(() => provider.Load("NoSuchPlugin.dll", false));
            }
            finally
            {
                // Unloads the host domain even when an assertion failed, so no host domain is left
                // behind.
                AppDomain.Unload(host);
                File.Delete(marker);
            }
        }

        [Fact]
        public void ALibraryWithoutAPluginIsUnloadedAndReported()
        {
            AppDomain host;
            PluginProvider provider = NewProvider(out host);
            UnloadedProbe probe = new UnloadedProbe();
            // The handler's target derives from MarshalByRefObject, so the host domain's event
            // reaches this domain's probe.
            provider.Unloaded += probe.OnUnloaded;
            try
            {
                // The loader's own library holds no plug-in.
                provider.Load("JALBERIO.FXCommProBACnet.UI.PluginLoader.dll", false);
                for (int i = 0; i < 200 && !probe.Unloaded; i++)
                    Thread.Sleep(50);

                Assert.True(probe.Unloaded);
                provider.Close();
                Assert.False(provider.PluginOpen);
            }
            finally
            {
                AppDomain.Unload(host);
            }
        }
    }
}
