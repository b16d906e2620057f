using System;
using System.IO;
using JALBERIO.Common;
using JALBERIO.Network.LON;
using JALBERIO.Network.LON.LoomWrapper;
using WelviLia;
using Xunit;

// The stand-in network's state file is named by a process-wide variable: the classes run one after the other.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LON.Tests
{
    /// <summary>
    /// The network interface and device of the LOOM wrapper on the stand-in network: the error paths the
    /// loader's commands rest on.
    /// </summary>
    public class LoomNetworkTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so the Guid gives each test its own state
        /// file and nothing carries over between tests.
        /// </summary>
        readonly string m_State = Path.Combine(Path.GetTempPath(), "LonNet_" + Guid.NewGuid().ToString("N") + ".xml");
        readonly EngineBasedLoomNetworkInterface m_Interface;

        public LoomNetworkTests()
        {
            // Set before the interface is built. The variable is process-wide, which is why the
            // assembly attribute runs the test classes one after the other.
            Environment.SetEnvironmentVariable("LON_NETWORK_STATE", m_State);
            m_Interface = new EngineBasedLoomNetworkInterface("tests");
        }

        public void Dispose()
        {
            m_Interface.Dispose();
            // File.Delete does not throw when the file was never written.
            File.Delete(m_State);
        }

        [Fact]
        public void OpenNetworkOnAnUnknownInterfaceFails()
        {
            // An unknown interface name throws instead of returning false, and until an open
            // succeeds SetLogicalAddress returns false.
            Assert.Throws<JALBERIOLoomException>(() => m_Interface.OpenNetwork("LON9", 0));
            Assert.False(m_Interface.SetLogicalAddress("1.10"));
            Assert.True(m_Interface.OpenNetwork("LON1", 0));
            // Once LON1 is open, "0.200" is still refused while "126.45" is accepted.
            Assert.False(m_Interface.SetLogicalAddress("0.200"));
            Assert.True(m_Interface.SetLogicalAddress("126.45"));
        }

        [Fact]
        public void AnAbsentDeviceIsNotDiscovered()
        {
            Assert.True(m_Interface.OpenNetwork("LON1", 0));
            Assert.False(m_Interface.addDeviceByNeuronID("0a0b0c0d0e0f"));
            LoomNetworkDevice absent = new LoomNetworkDevice("0a0b0c0d0e0f");
            try
            {
                // A failed exploration leaves the device unreachable, without node status, and
                // adds nothing to DevicesDiscovered.
                Assert.False(m_Interface.ExploreDevice(absent));
                Assert.False(absent.isReachable);
                Assert.Null(absent.getNodeStatus());
                Assert.Empty(m_Interface.DevicesDiscovered);
            }
            finally { absent.Dispose(); }
        }

        [Fact]
        public void ADeviceGivenAnUpperCaseNeuronIdIsExplored()
        {
            Assert.True(m_Interface.OpenNetwork("LON1", 0));
            LoomNetworkDevice md20 = new LoomNetworkDevice();
            try
            {
                // The ID is set through the property in upper case; the device is still found, as
                // it is under the lower-case ID used by the next test.
                md20.neuronID = "04A1B2C3D401";
                Assert.True(m_Interface.ExploreDevice(md20));
                Assert.Equal(8, md20.filesCount);
            }
            finally { md20.Dispose(); }
        }

        [Fact]
        public void FileTransferReadsBackWhatWasWritten()
        {
            Assert.True(m_Interface.OpenNetwork("LON1", 0));
            LoomNetworkDevice md20 = new LoomNetworkDevice("04a1b2c3d401");
            try
            {
                Assert.True(m_Interface.ExploreDevice(md20));
                Assert.Equal(8, md20.filesCount);
                byte[] data = { 1, 2, 3, 4, 5 };
                // Five bytes written at offset 10 of file 1 must come back unchanged from a
                // five-byte read at the same offset.
                Assert.Equal(LongOperationResult.SUCCESS, md20.blockingRandomFTPWrite(1, 10, data));
                byte[] read;
                Assert.Equal(LongOperationResult.SUCCESS, md20.blockingRandomFTPRead(1, 10, 5, out read));
                Assert.Equal(data, read);
                // A ten-byte read at offset 60 of file 1 and a write to file 0x1234 both return
                // FAILED rather than throwing.
                Assert.Equal(LongOperationResult.FAILED, md20.blockingRandomFTPRead(1, 60, 10, out read));
                Assert.Equal(LongOperationResult.FAILED, md20.blockingRandomFTPWrite(0x1234, 0, data));
            }
            finally { md20.Dispose(); }
        }

        [Fact]
        public void CatalogImportAddsTheListedTypes()
        {
            string root = Path.Combine(Path.GetTempPath(), "LonCatalog_" + Guid.NewGuid().ToString("N"));
            string types = Path.Combine(root, "types"), addOn = Path.Combine(root, "addon"), list = Path.Combine(addOn, "files.lst");
            Directory.CreateDirectory(types);
            Directory.CreateDirectory(addOn);
            // The import works on a copy of the shipped LDRF.CAT in a temporary folder, so the
            // test output's catalog is left as it was.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "LON", "Types", "LDRF.CAT"), Path.Combine(types, "LDRF.CAT"));
            File.WriteAllText(Path.Combine(addOn, "md20.xml"), "<catalog><type program=\"90000A5014050401\" kind=\"nv\" index=\"1\" name=\"UNVT_mode\">" +
                "<field name=\"mode\" type=\"Enum\" offset=\"0\" size=\"1\" min=\"0\" max=\"1\"><enum value=\"0\" name=\"AUTO\" /><enum value=\"1\" name=\"MANUAL\" /></field></type></catalog>");
            // The list names add-on files by a path relative to the list's own folder, here the
            // one type file beside it.
            File.WriteAllText(list, "md20.xml\n");
            // The finally block removes the whole temporary tree even when an assertion fails.
            try
            {
                Assert.True(JALBERIO.Network.LON.NI.LoomNetworkInterfaceServer.ImportCatalog(list, types));
                using (NLX.Converter catalog = new NLX.Converter(types, "LDRF.CAT"))
                    Assert.True(catalog.IsAKnownProgramIDScope("90000A5014050401", 3));

                File.WriteAllText(list, "missing.xml\n");
                // A list naming a file that does not exist makes the import throw LNXException
                // instead of returning false.
                Assert.Throws<NLX.LNXException>(() => JALBERIO.Network.LON.NI.LoomNetworkInterfaceServer.ImportCatalog(list, types));
            }
            finally { Directory.Delete(root, true); }
        }
    }
}
