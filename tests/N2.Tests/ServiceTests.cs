using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using JALBERIO.FXCommProN2.Client;
using Xunit;

namespace N2.Tests
{
    public class ServiceTests
    {
        /// <summary>
        /// Opens the port, adds the one address and waits up to 20 seconds for a single added
        /// device. On failure the message lists every result and the first 30 requests.
        /// </summary>
        private static IN2Device Scan(N2Network net, int address)
        {
            net.Open();
            net.Client.AddDevice(address, net.Port);
            Assert.True(net.WaitFor(() => net.Added.Count == 1, 20), string.Join(" | ", net.Results.Select(r => r.ProcedureType + ":" + r.Result + ":" + r.Message)) + " // " + string.Join(" | ", net.Requests().Take(30)));
            return net.Added[0];
        }

        /// <summary>
        /// Returns the last result of the type. Any earlier result of the same type would end the
        /// wait, so each test calls it once per type.
        /// </summary>
        private static WorkerEventArgs WaitResult(N2Network net, ProcedureType type, int seconds)
        {
            Assert.True(net.WaitFor(() => net.Results.Any(r => r.ProcedureType == type), seconds),
                string.Join(" | ", net.Results.Select(r => r.ProcedureType + ":" + r.Result)));
            return net.Results.Last(r => r.ProcedureType == type);
        }

        [Fact]
        public void TimeSynchSetsTheDeviceClock()
        {
            using (N2Network net = new N2Network())
            {
                IN2Device fx = Scan(net, 1);
                // The call returns whether the procedure was queued. The clock is checked only
                // after the worker's result arrives.
                Assert.True(net.Client.SendTimeSynchronization(new List<IN2Device> { fx }), "queue");
                WaitResult(net, ProcedureType.TimeSynch, 10);
                Assert.True(net.Model.Devices[1].Clock.HasValue, string.Join(" | ", net.Requests().Where(q => !q.StartsWith(">0183") && !q.StartsWith(">0109"))));
                // The device clock must lie within one minute of the local time taken after the
                // result.
                Assert.True(Math.Abs((net.Model.Devices[1].Clock.Value - DateTime.Now).TotalMinutes) < 1);
            }
        }

        [Fact]
        public void ApplicationIsStoppedAndStartedAgain()
        {
            using (N2Network net = new N2Network())
            {
                // A controller with a sub-net (pass-through, supported operations 0x0100) is a master device.
                net.Model.Devices[1].Records[0xFFF7] = new byte[] { 0x01, 0x00 };
                // Assert.IsAssignableFrom returns the object cast to IFxMasterDevice, which
                // ForceApplicationRunStatus takes.
                IFxMasterDevice fx = Assert.IsAssignableFrom<IFxMasterDevice>(Scan(net, 1));

                Assert.True(net.Client.ForceApplicationRunStatus(fx, eForceApplicationStatus.Stop));
                // After Stop, the low two bits of the status word must reach 0 and record 0xFFF8
                // must hold 00 00.
                Assert.True(net.WaitFor(() => (net.Model.Devices[1].StatusWord & 0x0003) == 0, 10), string.Join(" | ", net.Requests().Where(q => !q.StartsWith(">0183") && !q.StartsWith(">0109"))));
                Assert.Equal(new byte[] { 0x00, 0x00 }, net.Model.Devices[1].Records[0xFFF8]);

                Assert.True(net.Client.ForceApplicationRunStatus(fx, eForceApplicationStatus.Start));
                // After Start, the bits must reach 3 and record 0xFFF8 must hold 00 05.
                Assert.True(net.WaitFor(() => (net.Model.Devices[1].StatusWord & 0x0003) == 3, 10));
                Assert.Equal(new byte[] { 0x00, 0x05 }, net.Model.Devices[1].Records[0xFFF8]);
            }
        }

        [Fact]
        public void TrendUploadWritesTheSamplesToTheTrendFileAndClearsTheBuffer()
        {
            using (N2Network net = new N2Network())
            {
                // A controller with trends (supported operations 0x0040).
                net.Model.Devices[1].Records[0xFFF7] = new byte[] { 0x00, 0x40 };
                // The samples are taken before the scan over the full range 0 to uint.MaxValue,
                // because the upload is expected to empty the buffer.
                byte[] samples = net.Model.Devices[1].Trends[0].Range(0, uint.MaxValue);
                IFxDevice fx = Assert.IsAssignableFrom<IFxDevice>(Scan(net, 1));
                net.Client.StopDevicesPolling();

                string jtf = Path.Combine(Path.GetTempPath(), "N2Trend.jtf");
                // The path is fixed, so a file left by an earlier run is removed before the
                // upload.
                File.Delete(jtf);
                Assert.True(net.Client.TrendUpload(fx, jtf, true));
                Assert.Equal(ProcedureResult.Success, WaitResult(net, ProcedureType.TrendUpload, 30).Result);

                byte[] file = File.ReadAllBytes(jtf);
                Assert.Contains("nvoSupplyTemp", Encoding.ASCII.GetString(file));
                // The trend file must end with exactly these sample bytes: its last samples.Length
                // bytes are compared.
                Assert.Equal(samples, file.Skip(file.Length - samples.Length).ToArray());
                // With the third argument true, the device's trend buffer must be empty
                // afterwards.
                Assert.Empty(net.Model.Devices[1].Trends[0].Samples);
            }
        }

        [Fact]
        public void ApplicationDownloadWritesTheApplicationIntoTheDevice()
        {
            using (N2Network net = new N2Network())
            {
                // A controller without file transfer (supported operations 0) takes the standard download.
                net.Model.Devices[1].Records[0xFFF7] = new byte[] { 0x00, 0x00 };
                IN2Device fx = Scan(net, 1);
                string apd = Path.Combine(Path.GetDirectoryName(typeof(ServiceTests).Assembly.Location), "Data", "Samples", "AHUSample.apd");
                net.Client.StopDevicesPolling();
                Assert.True(net.Client.DownloadApplication(new List<IN2Device> { fx }, apd));
                Assert.Equal(ProcedureResult.Success, WaitResult(net, ProcedureType.ApplicationDownload, 60).Result);

                // The device holds the application's export (header and tables) from record 0 on.
                XmlDocument doc = new XmlDocument();
                doc.Load(apd);
                // Joins the text of every child of Export in document order. Record 0 is compared
                // as upper-case two-digit hex, so the export's text must be the same bytes written
                // that way.
                string export = string.Concat(doc.SelectNodes("//Export/*").Cast<XmlNode>().Select(n => n.InnerText));
                Assert.Equal(export, string.Concat(net.Model.Devices[1].Records[0x0000].Select(b => b.ToString("X2"))));
            }
        }

        [Fact]
        public void ApplicationUploadedByFileTransferTakesTheControllersConfigurationValues()
        {
            using (N2Network net = new N2Network())
            {
                // A controller with a file system and file transfer (supported operations 0x0030).
                net.Model.Devices[1].Records[0xFFF7] = new byte[] { 0x00, 0x30 };
                IN2Device fx = Scan(net, 1);
                net.Client.StopDevicesPolling();
                // The sample's export: the header, the 14-byte pointer table (the CP values table at 34),
                // then the CP values.
                string apd = Path.Combine(Path.GetDirectoryName(typeof(ServiceTests).Assembly.Location), "Data", "Samples", "AHUSample.apd");
                // As the program downloads to a controller with file transfer: the list of files. The
                // client leaves a dump of the zipped file in "C:\", under Mono a folder "C:" of the
                // current directory.
                string dir = Path.Combine(Path.GetTempPath(), "N2Tests");
                Directory.CreateDirectory(Path.Combine(dir, "C:"));
                string current = Environment.CurrentDirectory;
                // The current directory is process-wide and is restored in the finally block even
                // if the download throws.
                Environment.CurrentDirectory = dir;
                try
                {
                    Assert.True(net.Client.DownloadApplication(new List<IN2Device> { fx },
                        new List<KeyValuePair<eJalberioFileTypeID, string>> { new KeyValuePair<eJalberioFileTypeID, string>(eJalberioFileTypeID.Application, apd) }));
                }
                finally
                {
                    Environment.CurrentDirectory = current;
                }
                Assert.Equal(ProcedureResult.Success, WaitResult(net, ProcedureType.ApplicationDownload, 60).Result);
                Assert.True(net.Model.Devices[1].Files.ContainsKey(0) && net.Model.Devices[1].Files.ContainsKey(1));
                // Set on the controller after the download: nciSetpoint 24.00, nciHvacMode 3.
                byte[] code = net.Model.Devices[1].Files[0];
                // Bytes 34 to 36 of file 0 must be 08 34 01 as downloaded.
                Assert.Equal(new byte[] { 0x08, 0x34, 0x01 }, code.Skip(34).ToArray());
                // Overwriting them in the model stands for values changed on the controller, which
                // the upload must then bring back.
                code[34] = 0x09; code[35] = 0x60; code[36] = 0x03;

                string uploaded = Path.Combine(Path.GetTempPath(), "N2Upload.apd");
                File.Delete(uploaded);
                Assert.True(net.Client.UploadFile(fx, eJalberioFileTypeID.Application, uploaded));
                Assert.Equal(ProcedureResult.Success, WaitResult(net, ProcedureType.ApplicationUpload, 60).Result);
                // The upload merges the controller's configuration values into the .apd.
                XmlDocument doc = new XmlDocument();
                doc.Load(uploaded);
                // The merged .apd must show nciSetpoint as 24, and the CP values section must read
                // 096003, the three bytes just written in hex.
                Assert.Equal("24", ((XmlElement)doc.SelectSingleNode("//ApPoint[@Name='nciSetpoint']")).GetAttribute("Value"));
                Assert.Equal("096003", doc.SelectSingleNode("//Export/Section[@Description='CP Values Table']").InnerText);
            }
        }

        [Fact]
        public void FileTransferAskedToSendTheDeviceToInitLeavesItRunning()
        {
            using (N2Network net = new N2Network())
            {
                IN2Device fx = Scan(net, 1);
                net.Client.StopDevicesPolling();
                // The transfer sets the controller idle; asked to, it sends it to init once the file is complete.
                Assert.Equal(eDownloadingResult.DownloadOperationOK, new JALBERIO.FXCommProN2.Client.Procedures.FTP_Helper().Download(eFTPFileType.ApplicationByteCode, new byte[] { 1, 2, 3 }, fx.NetworkDevice, true));
                Assert.Equal(new byte[] { 1, 2, 3 }, net.Model.Devices[1].Files[0]);
                Assert.Equal(3, net.Model.Devices[1].StatusWord & 0x0003);
            }
        }

        [Fact]
        public void ApplicationOfAnotherCustomerIsRefusedBeforeAnythingIsSent()
        {
            using (N2Network net = new N2Network())
            {
                // One byte of record 0xFFFE is changed before the scan, so the device reports a
                // different customer.
                net.Model.Devices[1].Records[0xFFFE][9] = 0x02;
                IN2Device fx = Scan(net, 1);
                net.Client.StopDevicesPolling();
                string apd = Path.Combine(Path.GetDirectoryName(typeof(ServiceTests).Assembly.Location), "Data", "Samples", "AHUSample.apd");
                // The refusal is thrown synchronously by DownloadApplication with
                // CustomerID_ByteStream_Mismatch, not reported through a worker result.
                ApplicationDownloadException e = Assert.Throws<ApplicationDownloadException>(() => net.Client.DownloadApplication(new List<IN2Device> { fx }, apd));
                Assert.Equal(AppDownloadCheckFailure.CustomerID_ByteStream_Mismatch, e.CheckFailure);
                // No request starting with ">0190" may have been sent.
                Assert.DoesNotContain(net.Requests(), r => r.StartsWith(">0190"));
            }
        }
    }
}
