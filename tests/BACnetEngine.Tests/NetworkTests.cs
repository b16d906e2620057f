/*
 * Scans the shared engine's network and checks which controllers it finds and what it reports for
 * the AHU. It also checks that a device without a family id is kept but not treated as an FX
 * controller.
 */
using System.Linq;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using Xunit;

namespace BACnetEngine.Tests
{
    [Collection("Engine")]
    public class NetworkTests
    {
        private readonly EngineHost _host;

        public NetworkTests(EngineHost host)
        {
            _host = host;
        }

        [Fact]
        public void TheScanFindsTheFxControllersAndTheThirdPartyDevice()
        {
            IController[] controllers = _host.Controllers();

            // The ids are sorted so the check does not depend on the order of the controller list.
            Assert.Equal(new[] { 1001, 1002, 1004, 2001 }, controllers.Select(c => c.DeviceId).OrderBy(i => i));
            // The cast fails if the AHU is not reported as an IFxController.
            IFxController ahu = (IFxController)controllers.Single(c => c.DeviceId == 1001);
            Assert.Equal(0x0401, ahu.FamilyID);
            Assert.Equal("FX15 (1)", ahu.Name);
            Assert.Equal(NetworkStatus.Online, ahu.NetworkStatus);
            // The third-party device has no family id property: it is kept, not as an FX controller.
            Assert.False(controllers.Single(c => c.DeviceId == 2001).IsFx());
        }
    }
}
