/*
 * Checks two CommPro helpers on files written to a temporary directory. The first is the
 * application compatibility manager, which reads family, customer and firmware version from
 * application XML and compares them with a device's parameters. The second is the Motorola
 * S-record interpreter, which turns a firmware file into a byte image. Each test instance creates
 * its own directory in the constructor, and Dispose deletes it together with every file the tests
 * wrote.
 */
using System;
using System.Collections.Generic;
using System.IO;
using JALBERIO.CommPro.Compatibility;
using JALBERIO.CommPro.Device.Motorola;
using Xunit;

namespace BACnetUI.Tests
{
    public class CommProTests : IDisposable
    {
        /// <summary>
        /// A new GUID is drawn for each instance, and xUnit builds a fresh instance for each test,
        /// so tests never share files.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "BACnetUI.Tests." + Guid.NewGuid().ToString("N"));

        public CommProTests()
        {
            Directory.CreateDirectory(_dir);
        }

        public void Dispose()
        {
            Directory.Delete(_dir, true);
        }

        private string Write(string name, string text)
        {
            string path = Path.Combine(_dir, name);
            File.WriteAllText(path, text);
            return path;
        }

        /// <summary>Application XML as the .apd holds it: firmware version, header bytes 4-5 family, 6-7 customer.</summary>
        private string App(string family, string customer)
        {
            // The file name includes the family and the customer, so the two application files of
            // one test do not overwrite each other.
            return Write("app" + family + customer + ".xml",
                "<Application><FWVersion>V3_0</FWVersion><Export><Header>00000000" + family + customer + "00000001</Header></Export></Application>");
        }

        private static IDeviceCompatibilityParams Device(IAppCompatibilityManager manager, ushort family, ushort customer, string fw)
        {
            IDeviceCompatibilityParams dev = manager.CreateDeviceParams();
            dev.FamilyID = family;
            dev.CustomerID = customer;
            dev.FwRevision = fw;
            return dev;
        }

        [Fact]
        public void DownloadCheckReadsTheApplicationFileAndComparesItWithTheDevice()
        {
            // The shipped database: the FX15 (family 0401) takes firmware V3_0 applications from revision 3 on.
            IAppCompatibilityManager manager = new CompatibilityMaker().GetAppCompatibilityManager();
            manager.OpenDatabase(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "FxDeviceCompatibility.xml"));
            string app = App("0401", "0000");

            IAppCompatibilityParams appParams = manager.CreateAppParams(app);
            // The parsed header gives family 0x0401 and customer 0 as ushort values, and the
            // version comes from FWVersion.
            Assert.Equal(new object[] { (ushort)0x0401, (ushort)0, "V3_0" }, new object[] { appParams.FamilyID, appParams.CustomerID, appParams.FwVersion });

            Assert.Equal(AppCompatibleState.Compatible, manager.CheckApplicationCompatibility(app, Device(manager, 0x0401, 0, "4")));
            // Revision 2 is below the first revision the database accepts for V3_0, while revision
            // 4 is above it.
            Assert.Equal(AppCompatibleState.FirmwareNotCompatible, manager.CheckApplicationCompatibility(app, Device(manager, 0x0401, 0, "2")));
            Assert.Equal(AppCompatibleState.DeviceMismatch, manager.CheckApplicationCompatibility(app, Device(manager, 0x0A01, 0, "4")));
            // The family matches, but customer 7 in the application differs from the device's
            // customer 5.
            Assert.Equal(AppCompatibleState.CustomerMismatch, manager.CheckApplicationCompatibility(App("0401", "0007"), Device(manager, 0x0401, 5, "4")));
            // An application with no header is expected to give ApplicationError rather than
            // throw.
            Assert.Equal(AppCompatibleState.ApplicationError, manager.CheckApplicationCompatibility(Write("bad.xml", "<Application/>"), Device(manager, 0x0401, 0, "4")));
        }

        /// <summary>
        /// Builds one S1 record from a byte count (the data plus two address bytes and the
        /// checksum), a big-endian 16-bit address, the data, and the one's complement of the low
        /// byte of the sum. For address 0x0004 with data 0x03, the bytes 04 00 04 03 sum to 0x0B,
        /// the checksum is 0xF4 and the record is S104000403F4.
        /// </summary>
        private static string S1Record(int address, params byte[] data)
        {
            List<byte> bytes = new List<byte>();
            bytes.Add((byte)(data.Length + 3));
            bytes.Add((byte)(address >> 8));
            bytes.Add((byte)address);
            bytes.AddRange(data);
            int sum = 0;
            foreach (byte b in bytes)
                sum += b;
            bytes.Add((byte)~sum);
            return "S1" + BitConverter.ToString(bytes.ToArray()).Replace("-", "");
        }

        [Fact]
        public void FirmwareFileGivesTheImageWithGapsLeftErased()
        {
            // Writes data at 0x0000-0x0001 and at 0x0004 between an S0 header and an S9 end
            // record, which leaves addresses 2 and 3 unwritten.
            string file = Write("fw.a37", "S0030000FC\r\n" + S1Record(0x0000, 0x01, 0x02) + "\r\n" + S1Record(0x0004, 0x03) + "\r\nS9030000FC\r\n");

            byte[] image = new MotorolaInterpreter().GetByteArray(file, false);

            // Only the first five bytes are compared, because the image may be longer.
            Assert.True(image.Length >= 5);
            Assert.Equal(new byte[] { 0x01, 0x02, 0xFF, 0xFF, 0x03 }, new[] { image[0], image[1], image[2], image[3], image[4] });
        }
    }
}
