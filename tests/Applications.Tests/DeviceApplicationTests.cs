/*
 * Gives a device application a key, adds an input point and a PID object keyed under that key,
 * then renames the key. The test checks that both children's keys follow the rename and that the
 * object's container is the application.
 */
using System.IO;
using JALBERIO.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Applications;
using JALBERIO.FX.Common;
using JALBERIO.FX.Profiles;
using Xunit;

namespace Applications.Tests
{
    // FactoryRepository builds its factories unsynchronized: tests that use it run one at a time.
    [Collection("FactoryRepository")]
    public class DeviceApplicationTests
    {
        [Fact]
        public void ANewKeyIsCarriedIntoTheKeysOfTheProfileItemsAndObjects()
        {
            // The database connections point at the Data folder beside the test assembly and are
            // set before the device factory creates the FX15 device.
            DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(typeof(DeviceApplicationTests).Assembly.Location), "Data"));
            IDevice device = FactoryRepository.GetFactory<IDeviceFactory>().CreateDevice("FX15", "V2_0");

            // As the application builders make it: device first, then key, then points and objects.
            DeviceApplication devApp = new DeviceApplication(device);
            devApp.SetKey("D1");
            DeviceNV input = new DeviceNV("SpaceTemp", eDirection.Input, null);
            input.Key = "D1\\RIN\\SpaceTemp";
            devApp.AddInterfacePoint(input);
            IAppObject pid = FactoryRepository.GetFactory<IObjectFactory>().CreateAppObject("O_PID_ID");
            pid.Key = "D1/O1";
            devApp.AddInternalObject((IApplicationElement)pid);

            // Renaming D1 to D12 replaces only the leading part of each key: the backslash point
            // key and the slash object key both keep their tails.
            devApp.Key = "D12";

            Assert.Equal("D12\\RIN\\SpaceTemp", input.Key);
            Assert.Equal("D12/O1", pid.Key);
            Assert.Same(devApp, ((IApplicationElement)pid).Container);
        }
    }
}
