/*
 * Tests writing, relinquishing and watching objects of the AHU controller through the shared
 * engine's ObjectManager and WatchManager. The explore, write and relinquish calls run on the
 * engine thread, and the test thread waits for the UpdateObjectEvent that reports each result.
 * Results are compared with the priority array and property values of the BacDoc device records.
 * Because the engine is shared, tests that write relinquish the value and remove their watches at
 * the end.
 */
using System.Linq;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIOBacDocLib;
using Xunit;

namespace BACnetEngine.Tests
{
    [Collection("Engine")]
    public class ObjectTests
    {
        private readonly EngineHost _host;

        public ObjectTests(EngineHost host)
        {
            _host = host;
        }

        /// <summary>
        /// The controller profile is explored only once, the first time any test asks for an
        /// object. Single fails if the controller has no object of the type or more than one.
        /// </summary>
        private ICommProObject _exploredObject(eBACnetObjectTypes type)
        {
            IController ahu = _host.Controllers().Single(c => c.DeviceId == 1001);
            if (!_host.Invoke(() => ahu.IsProfileExplored))
            {
                _host.Invoke(() => Assert.True(_host.Engine.ServicesManager.ExploreControllerProfile(ahu, null)));
                Assert.True(_host.WaitFor(() => ahu.IsProfileExplored, 30));
            }
            return _host.Invoke(() => ahu.Objects().GetObjectsByType(type).Single());
        }

        /// <summary>
        /// The object is selected before its present value is written, or relinquished when
        /// relinquish is true, in which case value is not used. The test thread then waits up to 30
        /// seconds for the update event.
        /// </summary>
        private ObjectPropertyEventArgs _write(ICommProObject obj, string value, bool relinquish)
        {
            ObjectPropertyEventArgs result = null;
            _host.Invoke(() =>
            {
                IObjectManager objects = _host.Engine.ObjectManager;
                objects.UpdateObjectEvent += (s, e) => result = (ObjectPropertyEventArgs)e;
                objects.SelectObject(obj);
                BACnetProperty presentValue = obj[eBACnetPropertyIdentifier.PresentValue];
                Assert.True(relinquish ? objects.RelinquishObjectProperty(obj, presentValue)
                                       : objects.WriteObjectProperty(obj, presentValue, value));
            });
            Assert.True(_host.WaitFor(() => result != null, 30));
            return result;
        }

        [Fact]
        public void AWrittenPresentValueIsReadBackAndARelinquishRestoresTheDefault()
        {
            ICommProObject setpoint = _exploredObject(eBACnetObjectTypes.AV);
            BacDocObject device = BacDocNetwork.Current.FindDevice(1001).FindObject(2, 1);

            ObjectPropertyEventArgs written = _write(setpoint, "23.5", false);

            Assert.Equal(OperationStatus.eSuccess, written.OperationStatus);
            // Written at the tool's write priority (8), and read back from the controller.
            Assert.Equal("23.5", device.PriorityArray[7]);
            // The value is read from the engine's copy of the object, which shows it was read back
            // after the write.
            Assert.Equal("23.5", _host.Invoke(() => setpoint[eBACnetPropertyIdentifier.PresentValue].Value));

            ObjectPropertyEventArgs relinquished = _write(setpoint, null, true);

            Assert.Equal(OperationStatus.eSuccess, relinquished.OperationStatus);
            Assert.Null(device.PriorityArray[7]);
            Assert.Equal("20", _host.Invoke(() => setpoint[eBACnetPropertyIdentifier.PresentValue].Value));
        }

        [Fact]
        public void AWriteTheControllerRefusesIsReportedAndLeavesTheValue()
        {
            ICommProObject input = _exploredObject(eBACnetObjectTypes.AI);

            ObjectPropertyEventArgs written = _write(input, "99", false);

            Assert.Equal(OperationStatus.eWritePropertyError, written.OperationStatus);
            Assert.Equal(40, written.ErrorCode);
            // A refused write leaves the device's stored property value at 21.5.
            Assert.Equal("21.5", BacDocNetwork.Current.FindDevice(1001).FindObject(0, 1).Properties[85]);
        }

        [Fact]
        public void AWriteIsReportedForTheWrittenObjectAfterAnotherIsSelected()
        {
            ICommProObject setpoint = _exploredObject(eBACnetObjectTypes.AV);
            ICommProObject input = _exploredObject(eBACnetObjectTypes.AI);
            ObjectPropertyEventArgs written = null;
            _host.Invoke(() =>
            {
                IObjectManager objects = _host.Engine.ObjectManager;
                objects.UpdateObjectEvent += (s, e) => written = (ObjectPropertyEventArgs)e;
                // Watched, so that the write stays queued when the selection moves on.
                _host.Engine.WatchManager.AddWatch(setpoint);
                objects.SelectObject(setpoint);
                Assert.True(objects.WriteObjectProperty(setpoint, setpoint[eBACnetPropertyIdentifier.PresentValue], "22"));
                // The user moves on to another object before the write's answer is in.
                objects.SelectObject(input);
            });
            Assert.True(_host.WaitFor(() => written != null, 30));

            Assert.Equal(OperationStatus.eSuccess, written.OperationStatus);
            Assert.Same(setpoint, written.Object);
            Assert.Equal("22", BacDocNetwork.Current.FindDevice(1001).FindObject(2, 1).PriorityArray[7]);
            // The value is relinquished and the watch removed, so later tests on the shared engine
            // start from the default value with no watch.
            _write(setpoint, null, true);
            _host.Invoke(() => _host.Engine.WatchManager.RemoveWatch(setpoint));
        }

        [Fact]
        public void AnObjectIsNoLongerWatchedOnceTheWatchesOfItsControllerAreRemoved()
        {
            ICommProObject setpoint = _exploredObject(eBACnetObjectTypes.AV);
            _host.Invoke(() =>
            {
                _host.Engine.WatchManager.AddWatch(setpoint);
                // As a loaded session does for a controller whose application changed.
                _host.Engine.WatchManager.RemoveWatchesBelongingToController(setpoint.Owner);
            });

            // isUnderWatch is read on the engine thread after both calls have run there.
            Assert.False(_host.Invoke(() => _host.Engine.WatchManager.isUnderWatch(setpoint)));
        }
    }
}
