/*
 * Builds an IomObject from the XML an XM07 module is handed to the compiler in, and checks how
 * IomObjectManager maps its attributes onto inputs, outputs and attributes. It then writes the
 * reduced form with GetIomObjectsXmlStream and reads that back with FakeBuild. Each test first
 * calls GatewayConvertersTests.DataPath, which creates the DBConnections instance from the test
 * Data folder that the manager is built on.
 */
using System.Linq;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.FX.Objects.Iom;
using Xunit;

namespace Gateway.Tests
{
    public class IomObjectsTests
    {
        // An IOM object of an XM07 module (Configurations/LocalBusDevices/IOMs/IOMDevices.xml) as the
        // FX Builder hands it to the compiler: universal input UI1, relay output DO1, the setup of UI1.
        const string XM07Object =
            "<Iom DevAddr='1' AppID='0x9000070100' DevKey='XM07_1' IomObjectID='2' IsLastOnDev='1'>" +
            "<Inputs><UI1 LogicalAddress='0' SNVTType='105' IsConnected='1' isPermanent='0' LinkReference='0A0B0C' SNVTCompatibleList='105,39' /></Inputs>" +
            "<Outputs><DO_1 LogicalAddress='4' isMapAsOO='2' ObjOffset='1' AbsoluteObjectIndex='7' SNVTType='95' IsWritable='1' DisplayWritable='0' /></Outputs>" +
            "<Attributes><UI1Setup LogicalAddress='0' SNVTType='8' isPermanent='1' Value='3' /></Attributes>" +
            "</Iom>";

        [Fact]
        public void IomObjectManagerReadsAnXM07ObjectAndWritesItsReducedForm()
        {
            // This must come before GetInstance, because DataPath is what calls
            // DBConnections.CreateInstance on the Data folder.
            GatewayConvertersTests.DataPath();
            IomObjectManager manager = new IomObjectManager(DBConnections.GetInstance());

            IomObject iom = manager.Build(XM07Object);

            // DevAddr and AppID stay strings, IomObjectID becomes the int 2, and IsLastOnDev='1'
            // reads as true.
            Assert.Equal(new object[] { "1", "0x9000070100", "XM07_1", 2, true },
                new object[] { iom.DeviceAddress, iom.ApplicationId, iom.DeviceKey, iom.IomObjNumber, iom.IsLast });
            IomInput ui1 = (IomInput)iom.Inputs.Single();
            // The link reference is the raw firmware data of the input.
            Assert.Equal(new byte[] { 0x0A, 0x0B, 0x0C }, ui1.FWInfo.Raw);
            // isPermanent='0' reads as false, and the input's type comes from SNVTType 105.
            Assert.Equal(new object[] { "0", true, false, 105 }, new object[] { ui1.LogicalAddress, ui1.IsConnected, ui1.IsPermanent, ui1.Type.NumericID });
            // Any non-zero isMapAsOO maps the output on an object output; an output with no
            // IsConnected counts as connected; DisplayWritable counts by its presence.
            IomOutput do1 = (IomOutput)iom.Outputs.Single();
            Assert.Equal(new object[] { true, true, true, 1, 7, true },
                new object[] { do1.IsAoo, do1.IsConnected, do1.IsWritable, do1.OutputObjOffset, do1.AbsoluteObjIndex, do1.DisplayWritable });
            IomAttribute setup = (IomAttribute)iom.Attributes.Single();
            // The Value '3' is kept, isPermanent='1' shows as MappedOnPermanentInput, and the
            // attribute counts as connected with no IsConnected given.
            Assert.Equal(new object[] { "3", true, true }, new object[] { setup.Value.ToString(), setup.MappedOnPermanentInput, setup.IsConnected });

            // The same object is added twice, so ObjectNumber counts the entries in the
            // collection, giving 2.
            XmlNode reduced = manager.GetIomObjectsXmlStream(new IomObjectCollection { iom, iom });
            Assert.Equal("2", reduced.Attributes["ObjectNumber"].Value);
            // IomObjID is the position in the list, not the object's own number.
            Assert.Equal(new[] { "1", "2" }, reduced.SelectNodes("Iom/IomObjID").Cast<XmlNode>().Select(n => n.InnerText));
            XmlNode first = reduced.SelectSingleNode("Iom");
            Assert.Equal(new[] { "105,39", "0", "0" }, new[] { "SNVTCompatibleList", "LogicalAddress", "isPermanent" }
                .Select(n => first.SelectSingleNode("InReferences/UI1/" + n).InnerText));
            // The input gets no BitSet element in the reduced form, while the output below gets
            // BitSet 0.
            Assert.Null(first.SelectSingleNode("InReferences/UI1/BitSet"));
            // The DisplayWritable of 1 comes from the source's DisplayWritable='0', which is
            // present.
            Assert.Equal(new[] { "95", "4", "0", "1" }, new[] { "SNVTType", "LogicalAddress", "BitSet", "DisplayWritable" }
                .Select(n => first.SelectSingleNode("OutReferences/DO_1/" + n).InnerText));
            Assert.Equal(new[] { "8", "0", "3" }, new[] { "SNVTType", "LogicalAddress", "Value" }
                .Select(n => first.SelectSingleNode("Attributes/UI1Setup/" + n).InnerText));
        }

        [Fact]
        public void AModuleWrittenInItsReducedFormReadsBackWithItsInputsOutputsAndAttributes()
        {
            GatewayConvertersTests.DataPath();
            IomObjectManager manager = new IomObjectManager(DBConnections.GetInstance());
            XmlNode reduced = manager.GetIomObjectsXmlStream(new IomObjectCollection { manager.Build(XM07Object) });
            // A built module has no name of its own, and FakeBuild makes none without one.
            reduced.SelectSingleNode("Iom/Name").InnerText = "XM07_1";

            // FakeBuild reads the reduced Iom element, not the compiler form that Build reads.
            IomObject iom = manager.FakeBuild(reduced.SelectSingleNode("Iom").OuterXml);

            IomInput ui1 = (IomInput)iom.Inputs.Single();
            Assert.Equal(new object[] { "UI1", "0", 105 }, new object[] { ui1.Name, ui1.LogicalAddress, ui1.Type.NumericID });
            IomOutput do1 = (IomOutput)iom.Outputs.Single();
            // The logical address 4, the offset 1 and the absolute index 7 come back unchanged
            // from the reduced form.
            Assert.Equal(new object[] { "DO_1", "4", 1, 7 }, new object[] { do1.Name, do1.LogicalAddress, do1.OutputObjOffset, do1.AbsoluteObjIndex });
            IomAttribute setup = (IomAttribute)iom.Attributes.Single();
            // UI1Setup comes back with its value 3 and its mapping on a permanent input.
            Assert.Equal(new object[] { "UI1Setup", "3", true }, new object[] { setup.Name, setup.Value.ToString(), setup.MappedOnPermanentInput });
        }
    }
}
