/*
 * Reconnects the shared engine with another peer instance and checks that a newly made driver
 * reads that instance from the saved settings. The original instance is restored in finally, so
 * later tests in the shared Engine collection keep the original settings.
 */
using JALBERIO.BACnet.Driver.BacDoc;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using Xunit;

namespace BACnetEngine.Tests
{
    [Collection("Engine")]
    public class ConnectionTests
    {
        private readonly EngineHost _host;

        public ConnectionTests(EngineHost host)
        {
            _host = host;
        }

        /// <summary>
        /// The connection is closed before its parameters change and connected again after, all on
        /// the engine thread.
        /// </summary>
        private void _reconnect(int instance)
        {
            _host.Invoke(() =>
            {
                IConnectionManager connection = _host.Engine.ConnectionManager;
                connection.Close();
                connection.ConnectionParams.BACnetPeerInstance = instance;
                connection.Connect();
            });
        }

        [Fact]
        public void TheDeviceInstanceOfAConnectionIsLoadedAgainAtTheNextStart()
        {
            // The current instance is read before the change, so the finally block can put it
            // back.
            int instance = _host.Invoke(() => _host.Engine.ConnectionManager.ConnectionParams.BACnetPeerInstance);
            _reconnect(4321);
            try
            {
                // The next start's engine makes its driver as Init does, from the saved settings.
                Assert.Equal(4321, new BACnetDriverMaker().MakeDriver().DriverSettings().GeneralSettings.OurInstance);
            }
            finally
            {
                _reconnect(instance);
            }
        }
    }
}
