/*
 * Downloads the AHU sample to controllers found on the BacDoc network and uploads it back, all
 * through the shared engine's ServicesManager. Each service is started on the engine thread, and
 * the test waits for its completion event before reading the device records held by BacDocNetwork.
 * The tests expect the device's file 2 to match the application's export stream after a download.
 * A controller of another family is expected to be refused.
 */
using System;
using System.IO;
using System.Linq;
using JALBERIO.Common.Application.CommPro;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIOBacDocLib;
using Xunit;

namespace BACnetEngine.Tests
{
    [Collection("Engine")]
    public class ApplicationTests
    {
        private static readonly string Sample = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUSample.apd");
        private readonly EngineHost _host;

        public ApplicationTests(EngineHost host)
        {
            _host = host;
        }

        /// <summary>
        /// The handler and the start call both run on the engine thread. The test thread then polls
        /// for up to 120 seconds until the completion event has set result, and the start call must
        /// return true.
        /// </summary>
        private ServiceEventArgs _run(Func<IServicesManager, bool> start)
        {
            ServiceEventArgs result = null;
            _host.Invoke(() =>
            {
                _host.Engine.ServicesManager.ServiceCompletedEvent += (s, e) => result = e;
                Assert.True(start(_host.Engine.ServicesManager));
            });
            Assert.True(_host.WaitFor(() => result != null, 120));
            return result;
        }

        [Fact]
        public void AnApplicationDownloadedToTheControllerIsUploadedBack()
        {
            IController ahu = _host.Controllers().Single(c => c.DeviceId == 1001);
            BacDocDevice device = BacDocNetwork.Current.FindDevice(1001);
            // The expected export is built straight from the sample file, without the engine, so
            // it can be compared with what the controller received.
            byte[] export = new CommProApplicationManager().BuildCommProApplicationBACnet(File.ReadAllBytes(Sample)).ExportStream();

            ServiceEventArgs downloaded = _run(s => s.DownloadApplication(new[] { ahu }.ToList(), Sample, null));

            Assert.Equal(OperationStatus.eSuccess, downloaded.OperationStatus);
            // The controller holds the application's database and was restarted warm to run it.
            Assert.Equal(export, device.Files[2]);
            Assert.Equal(1, device.LastReinitializeState);
            // Set on the controller after the download: nciSetpoint 24.00, nciHvacMode 3.
            Assert.Equal(new byte[] { 0x08, 0x34, 0x01 }, export.Skip(34).ToArray());
            // Changing these bytes in the device's copy makes the upload bring back values that
            // exist only on the controller.
            device.Files[2][34] = 0x09; device.Files[2][35] = 0x60; device.Files[2][36] = 0x03;

            string uploaded = Path.Combine(Path.GetTempPath(), "BACnetEngineUpload.apd");
            // Deleting the file first stops an earlier run's upload from passing the assertions
            // below.
            File.Delete(uploaded);
            _run(s => s.UploadApplication(ahu, uploaded, null));

            // The .apd read back from the controller takes the controller's configuration values, and
            // the controller's application database is saved beside it.
            ICommProApplicationBACnet app = new CommProApplicationManager().BuildCommProApplicationBACnet(File.ReadAllBytes(uploaded));
            Assert.Equal("24", app.NetworkProfile.NetworkItems.First(i => i.Name == "nciSetpoint").Value.Serialize());
            Assert.Equal(device.Files[2], app.ExportStream());
            // The .txt written beside the uploaded .apd must hold the same bytes as the
            // controller's file.
            Assert.Equal(device.Files[2], File.ReadAllBytes(Path.ChangeExtension(uploaded, ".txt")));
        }

        [Fact]
        public void AnApplicationOfAnotherFamilyIsNotDownloaded()
        {
            IController fcu = _host.Controllers().Single(c => c.DeviceId == 1002);

            ServiceEventArgs downloaded = _run(s => s.DownloadApplication(new[] { fcu }.ToList(), Sample, null));

            // A refused download reports error code -1001 and leaves the controller's file 2
            // empty.
            Assert.Equal(-1001, downloaded.ErrorCode);
            Assert.Empty(BacDocNetwork.Current.FindDevice(1002).Files[2]);
        }
    }
}
