using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using JALBERIO.Common;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using Xunit;

namespace BACnetEngine.Tests
{
    /// <summary>
    /// The engine as the program starts it (EngineMaker, Init with the driver named by the program's
    /// DRIVER_ASSEMBLY setting), on a thread with a message loop as the main window's; connected,
    /// with the router on network 1000.
    /// </summary>
    public sealed class EngineHost : IDisposable
    {
        private readonly Control _control;
        public IEngineManager Engine { get; private set; }

        public EngineHost()
        {
            Control control = null;
            Exception error = null;
            ManualResetEvent ready = new ManualResetEvent(false);
            Thread thread = new Thread(() =>
            {
                try
                {
                    control = new Control();
                    IntPtr handle = control.Handle;
                    string bin = AppDomain.CurrentDomain.BaseDirectory;
                    // As MainForm does before starting the engine.
                    DBConnections.CreateInstance(Path.Combine(bin, "Data"));
                    TypeBuilder.CreateInstance();
                    Engine = new EngineMaker().MakeEngine();
                    Engine.Init(Path.Combine(bin, "JALBERIO.FXCommProBACnet.Driver.BacDoc.dll"), Path.Combine(bin, "Data"));
                    Engine.NetworkManager.NetworkParams.NetworkNumber = 1000;
                    Engine.NetworkManager.NetworkParams.WhoIsWaitTimeOut = 1;
                    Engine.NetworkManager.NetworkParams.PingWaitTimeOut = 1;
                    // MainForm's default setting ENABLE_APPLICATION_DATABASE_DOWNLOAD.
                    Engine.ServicesManager.EnableApplicationDatabaseDownload = true;
                    Engine.ConnectionManager.Connect();
                }
                catch (Exception e)
                {
                    error = e;
                }
                ready.Set();
                Application.Run();
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.IsBackground = true;
            thread.Start();
            ready.WaitOne();
            _control = control;
            if (error != null)
            {
                throw error;
            }
        }

        public T Invoke<T>(Func<T> f)
        {
            return (T)_control.Invoke(f);
        }

        public void Invoke(Action a)
        {
            _control.Invoke(a);
        }

        /// <summary>
        /// Polls the condition on the engine's thread until it holds or the time is up.
        /// </summary>
        public bool WaitFor(Func<bool> condition, int seconds)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (DateTime.Now < end)
            {
                if (Invoke(condition))
                {
                    return true;
                }
                Thread.Sleep(50);
            }
            return false;
        }

        /// <summary>
        /// Scans for masters once, as Network > Scan does.
        /// </summary>
        public IController[] Controllers()
        {
            if (!Invoke(() => Engine.NetworkManager.ControllerList().Any()))
            {
                bool completed = false;
                Invoke(() =>
                {
                    Engine.NetworkManager.ScanCompletedEvent += (s, e) => completed = true;
                    Assert.True(Engine.NetworkManager.ScanNetworkForMaster(0, 255, null));
                });
                Assert.True(WaitFor(() => completed, 30));
            }
            return Invoke(() => Engine.NetworkManager.ControllerList().ToArray());
        }

        public void Dispose()
        {
            _control.BeginInvoke(new Action(Application.ExitThread));
        }
    }

    [CollectionDefinition("Engine")]
    public class EngineCollection : ICollectionFixture<EngineHost>
    {
    }
}
