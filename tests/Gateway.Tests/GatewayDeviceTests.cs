using System.Linq;
using System.Xml;
using JALBERIO.FX.Devices.Gateway;
using Xunit;

namespace Gateway.Tests
{
    public class GatewayDeviceTests
    {
        [Fact]
        public void Sys91DeviceHasAPointPerModuleWithTheDatabaseBindingsAndSavesForTheFxBuilder()
        {
            string db = GatewayConvertersTests.DataPath();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<GwDev Key='K1' Name='DX1' Protocol='Sys91' Type='DX' Address='5'><GwPoints /></GwDev>");
            GatewayDevice dev = new GatewayDeviceBuilder(db, "1").BuildGatewayDeviceFromAPD(doc.DocumentElement);

            // The modules of Objects/O_gateway_id/DX-9100.xml, numbered by their base address, with
            // the bindings the database selects by default.
            Assert.Equal(new[] { "AI1:32", "AI2:48", "AO1:144", "DO:160" }, dev.Points.Select(p => p.ShortName + ":" + p.ItemNumber));
            GatewayDeviceAttribute hil = dev.Points[0].Attributes.Single(a => a.ShortName == "AI1_HIL");
            Assert.Equal(new[] { "6", "105", "105,39,63,81,113" }, new[] { hil.AttributeNumber, hil.SNVTType, hil.SNVTCompatibleList });
            // A display-writable attribute is written ("2") at module 32, offset 6; its only binding,
            // the attribute one, is the default.
            GwAttributeBinding att = hil.Bindings.Single();
            Assert.Equal(new object[] { BindingTypes.Attribute, true, "2,32,6" }, new object[] { att.BindTypeEnum, att.Selected, att.Reference });
            Assert.True(DBase.GetInstance().IsDisplayWritable(hil));
            Assert.Equal(3, dev.Points[3].Attributes.Single(a => a.ShortName == "DO_DO4").BitSet);

            // Saved for the APD, as loaded from a project: with its address.
            Assert.Equal("5", new GatewayDeviceManager(db, "SI").SaveGatewayForAPD(dev).Attributes["Address"].Value);

            // A read attribute reads (command 2) in fast poll (read mode 3).
            XmlNode saved = new GatewayDeviceManager(db, "SI").SaveGatewayDeviceForFxBuilder(dev);
            XmlNode read = saved.SelectSingleNode("GwPoints/GwPoint[@Name='AI1']/GwAtts/GwAtt[@Name='AI1_AI']/GwBinds/GwBind");
            Assert.Equal(new[] { "OUT", "2", "3", "1", "1,32,0" },
                new[] { "BindType", "ProtocolCommand", "Mode", "Selected", "Reference" }.Select(a => read.Attributes[a].Value));
        }

        [Fact]
        public void N2OpenWriteCommandsFollowTheMasterDeviceFirmware()
        {
            string db = GatewayConvertersTests.DataPath();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<GwDev Key='K2' Name='VAV1' Protocol='N2Open' Address='7'><GwPoints>" +
                        "<GwPoint Name='ZNT' Description='ZNT' Region='1' ItemNum='0'><GwAtts /></GwPoint></GwPoints></GwDev>");
            Assert.Equal("1", DBase.GetInstance().GetMasterDeviceFwType("FX15", "V2_0"));

            GatewayPoint fxa = new GatewayDeviceBuilder(db, "1").BuildGatewayDeviceFromAPD(doc.DocumentElement).Points.Single();
            GatewayPoint fxb = new GatewayDeviceBuilder(db, "2").BuildGatewayDeviceFromAPD(doc.DocumentElement).Points.Single();

            // The disabled object configuration (attribute 1) is left out.
            Assert.Equal(new[] { "ZNT_STAT", "ZNT_AV", "ZNT_LA" }, fxa.Attributes.Select(a => a.ShortName));
            // "Write as override" (3) only exists on firmware type 2; the default stays override (1).
            GwAttributeBinding inFxa = fxa.Attributes[1].Bindings.GetItem(BindingTypes.Input);
            GwAttributeBinding inFxb = fxb.Attributes[1].Bindings.GetItem(BindingTypes.Input);
            Assert.Equal(new[] { 1, 8 }, inFxa.SupportedN2Commands.Select(c => c.ID));
            Assert.Equal(new[] { 1, 3, 8 }, inFxb.SupportedN2Commands.Select(c => c.ID));
            Assert.Equal(new[] { 1, 1 }, new[] { inFxa.N2Cmd.ID, inFxb.N2Cmd.ID });
        }
    }
}
