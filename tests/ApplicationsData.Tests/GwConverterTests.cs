/*
 * Checks that converting an old gateway .apd for FX15 V2_0 leaves out a device whose Enable is 0.
 * The test loads the sample, clones its DX-9100 node as a second device DX2 at address 6 that is
 * disabled, and saves the edited copy to a temporary file. It then converts that file and expects
 * no errors, with only DX1 and VAV1 among the converted gateway devices.
 */
using System.IO;
using System.Linq;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.FX.Applications.Data.Converters.GatewayConverter;
using Xunit;

namespace ApplicationsData.Tests
{
    [Collection("FactoryRepository")]
    public class GwConverterTests
    {
        [Fact]
        public void ADisabledDeviceOfAnOldGatewayObjectIsLeftOut()
        {
            string bin = Path.GetDirectoryName(typeof(GwConverterTests).Assembly.Location);
            // The XML database has to be opened before the converter runs.
            DBConnections.CreateInstance(Path.Combine(bin, "Data"));
            XmlDocument apd = new XmlDocument();
            apd.Load(Path.Combine(bin, "Data", "Samples", "GatewaySampleOld.apd"));
            // A second DX-9100, DX2 at address 6, disabled, under the DX1 gateway object.
            XmlNode dx2 = apd.SelectSingleNode("//DX-9100").CloneNode(true);
            dx2.SelectSingleNode("Address").InnerText = "6";
            dx2.SelectSingleNode("Enable").InnerText = "0";
            dx2.SelectSingleNode("UserName").InnerText = "DX2";
            apd.SelectSingleNode("//N2Devices").AppendChild(dx2);
            // A random temporary name lets the edited sample be written without changing the file
            // in the output folder.
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".apd");
            apd.Save(file);

            GwConverter converter = new GwConverter(file, "FX15", "V2_0");
            XmlDocument converted = converter.Convert();
            File.Delete(file);
            Assert.True(converter.ErrorsCount == 0, converter.GetErrorsDescription());
            // Assert.Equal on sequences compares them element by element, so the order DX1, VAV1
            // is also checked.
            Assert.Equal(new[] { "DX1", "VAV1" },
                converted.SelectNodes("Configuration/GatewayDevices/GwDev/@Name").Cast<XmlNode>().Select(n => n.Value));
        }
    }
}
