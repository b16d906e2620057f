/*
 * Loads saved sessions into the engine shared through the "Engine" collection fixture and checks
 * the outcome that SerializeSessionEvent reports. The three sessions are an empty one, one
 * cancelled from its progress callback, and one whose slave controller answers. Each test
 * subscribes a handler that appends every reported status to its own list, then calls LoadSession
 * on an XmlReader over literal session XML through the host's Invoke. Engine state such as the
 * controller list is read back through Invoke too. When the outcome arrives later, WaitFor polls a
 * condition before the statuses are checked.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using Xunit;

namespace BACnetEngine.Tests
{
    [Collection("Engine")]
    public class SessionTests
    {
        /// <summary>
        /// Shared with the other classes of the "Engine" collection, so any controller a test
        /// leaves listed is seen by the next test.
        /// </summary>
        private readonly EngineHost _host;

        public SessionTests(EngineHost host)
        {
            _host = host;
        }

        [Fact]
        public void ASessionSavedWithoutDevicesIsReportedLoaded()
        {
            List<SerializeOperationStatus> statuses = new List<SerializeOperationStatus>();
            _host.Invoke(() =>
            {
                _host.Engine.SerializeSessionEvent += (s, e) => statuses.Add(e.SerializeOperationStatus);
                // What Save session writes before the window's layout when no controller is listed.
                XmlReader reader = XmlReader.Create(new StringReader("<Session Version=\"1\"><UI /></Session>"));
                Assert.True(_host.Engine.LoadSession(reader, null));
            });

            // There is no WaitFor here: the assertion expects eSuccess to have been reported
            // already, and only once, by the time LoadSession returns for a session with no
            // devices.
            Assert.Equal(new[] { SerializeOperationStatus.eSuccess }, statuses.ToArray());
        }

        [Fact]
        public void ALoadCancelledWhileTheControllersAreCheckedLeavesNoController()
        {
            List<SerializeOperationStatus> statuses = new List<SerializeOperationStatus>();
            _host.Invoke(() =>
            {
                _host.Engine.SerializeSessionEvent += (s, e) => statuses.Add(e.SerializeOperationStatus);
                XmlReader reader = XmlReader.Create(new StringReader("<Session Version=\"1\"><Devices><FxMasterDevice Name=\"AHU-1\" " +
                    "PhysicalAddress=\"1\" NetworkNumber=\"1000\" DeviceId=\"1001\" MaxAPDULength=\"480\" SegmentationSupport=\"3\" " +
                    "FamilyId=\"1025\" ApplicationId=\"5\" /></Devices><UI /></Session>"));
                // The user cancels as soon as the load shows its progress.
                Assert.True(_host.Engine.LoadSession(reader, p => _host.Engine.AbortCurrentService()));
            });

            // WaitFor returns false if eAbort has not been reported in time, which fails the test
            // instead of letting it hang.
            Assert.True(_host.WaitFor(() => statuses.Contains(SerializeOperationStatus.eAbort), 30));
            // After the abort the controller list must be empty, so the FxMasterDevice named in
            // the XML is not kept.
            Assert.Empty(_host.Invoke(() => _host.Engine.NetworkManager.ControllerList().ToArray()));
        }

        [Fact]
        public void ASavedSlaveControllerThatAnswersIsLoadedOnline()
        {
            List<SerializeOperationStatus> statuses = new List<SerializeOperationStatus>();
            _host.Invoke(() =>
            {
                _host.Engine.SerializeSessionEvent += (s, e) => statuses.Add(e.SerializeOperationStatus);
                XmlReader reader = XmlReader.Create(new StringReader("<Session Version=\"1\"><Devices><SlaveDevice Name=\"Meter-3\" " +
                    "PhysicalAddress=\"3\" NetworkNumber=\"1000\" DeviceId=\"2001\" MaxAPDULength=\"480\" SegmentationSupport=\"0\" " +
                    "Port=\"0\" IPAddress=\"127.0.0.1\" /></Devices><UI /></Session>"));
                Assert.True(_host.Engine.LoadSession(reader, null));
            });

            Assert.True(_host.WaitFor(() => statuses.Count > 0, 30));
            // Once the first status has arrived, it must be the only one and it must be eSuccess.
            Assert.Equal(new[] { SerializeOperationStatus.eSuccess }, statuses.ToArray());
            // The loaded controller is expected to be the last one in the list.
            IController meter = _host.Invoke(() => _host.Engine.NetworkManager.ControllerList().Last());
            Assert.Equal(2001, meter.DeviceId);
            Assert.Equal(NetworkStatus.Online, _host.Invoke(() => meter.NetworkStatus));
            // The other cases scan for themselves when they find no controller listed.
            _host.Invoke(() => _host.Engine.NetworkManager.RemoveController(meter));
        }
    }
}
