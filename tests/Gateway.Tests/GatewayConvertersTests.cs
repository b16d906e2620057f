using System.IO;
using System.Linq;
using System.Xml;
using ApdGatewayConverter;
using JALBERIO.Common;
using JALBERIO.FX.GatewayConverter;
using Xunit;

// The gateway database, the type builders and DBConnections are process-wide singletons.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Gateway.Tests
{
    /// <summary>
    /// Data/Samples/GatewaySampleOld.apd: two old gateway objects, one on a DX-9100 (DX1), one on an
    /// N2Open device (VAV1), and a link from the DX1 output to an AVERAGE object.
    /// </summary>
    public class GatewayConvertersTests
    {
        internal static string DataPath()
        {
            string path = Path.Combine(Path.GetDirectoryName(typeof(GatewayConvertersTests).Assembly.Location), "Data");
            DBConnections.CreateInstance(path);
            return path;
        }

        static string CopyOfSample()
        {
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".apd");
            File.Copy(Path.Combine(DataPath(), "Samples", "GatewaySampleOld.apd"), file);
            return file;
        }

        static XmlNodeList Objects(XmlDocument apd)
        {
            return apd.SelectNodes("Configuration/AppObjects/O_Macro/I_Configuration/AppObjects/*");
        }

        [Fact]
        public void GwConverterReplacesTheOldGatewayObjectsByDevicesAndNewObjectsAndMovesTheLink()
        {
            string input = CopyOfSample(), output = input + ".new";
            GwConverter.Init(DataPath(), "SI", "FX15", "V2_0");
            Assert.True(new GwConverter(input, null).IsOldGatewayFormat());

            GwConverter converter = new GwConverter(input, output);
            converter.ConvertAPD();
            Assert.True(converter.ErrorsCount == 0, converter.GetErrorsDescription());
            converter.Save();

            Assert.False(new GwConverter(output, null).IsOldGatewayFormat());
            XmlDocument apd = new XmlDocument();
            apd.Load(output);
            File.Delete(input);
            File.Delete(output);
            // The old objects are gone; one new object per device follows the other objects.
            Assert.Equal(new[] { "AverageTemp", "DX1", "VAV1" },
                Objects(apd).Cast<XmlNode>().Select(n => n.SelectSingleNode("UserName").InnerText));
            Assert.Equal("3", apd.SelectSingleNode("Configuration/AppObjects/O_Macro/NumberOfObjects").InnerText);
            XmlNode dxObject = Objects(apd)[1];
            Assert.Equal("1", dxObject.SelectSingleNode("GwObjID").InnerText);
            // The output shown on a display stays displayable.
            Assert.Equal("1", dxObject.SelectSingleNode("OutReferences/AI1_AI/IsDisplayable").InnerText);

            // The devices, as the APD keeps them, with the bindings of the old objects.
            XmlNode dx = apd.SelectSingleNode("Configuration/GatewayDevices/GwDev[@Name='DX1']");
            Assert.Equal(new[] { "Sys91", "5", "DX" },
                new[] { dx.Attributes["Protocol"].Value, dx.Attributes["Address"].Value, dx.Attributes["Type"].Value });
            Assert.Equal(dxObject.SelectSingleNode("DevKey").InnerText, dx.Attributes["Key"].Value);
            Assert.Equal("32", dx.SelectSingleNode("GwPoints/GwPoint[@Name='AI1']/@ItemNum").Value);
            Assert.Equal(new[] { "OUT:2:3" }, Binds(dx, "AI1_AI"));
            Assert.Equal(new[] { "ATT:0:0" }, Binds(dx, "AI1_HIL"));
            Assert.Equal("30", dx.SelectSingleNode("GwPoints/GwPoint/GwAtts/GwAtt[@Name='AI1_HIL']/GwBinds/GwBind/@DefaultValue").Value);
            XmlNode vav = apd.SelectSingleNode("Configuration/GatewayDevices/GwDev[@Name='VAV1']");
            // The N2Open input writes with the default command of the FX15 V2_0 firmware (override).
            Assert.Equal(new[] { "IN:1:1" }, Binds(vav, "ZNT_AV"));
            Assert.Equal(new[] { "OUT:2:1" }, Binds(vav, "ZNT_STAT"));
            // VAV1, the second device, has one new object: its attributes and its object list say 1.
            Assert.Equal("1", vav.SelectSingleNode("GwPoints/GwPoint/GwAtts/GwAtt[@Name='ZNT_STAT']/@GwObjID").Value);
            Assert.Equal("1", vav.SelectSingleNode("GwObjs/GwObj/@ID").Value);

            // The link from the old DX1 output now leaves the new DX1 object (index 1) to the
            // average (index 0).
            XmlNode link = apd.SelectSingleNode("Configuration/AppObjects/O_Macro/I_Configuration/Connections/Item");
            Assert.Equal(new[] { "1", "0", "0", "0" }, new[] { "Source/Index", "Source/SubIndex", "Target/Index", "Target/SubIndex" }
                .Select(p => link.SelectSingleNode(p).InnerText));
        }

        /// <summary>
        /// The sample, changed by edit, converted by GwConverter without errors and saved: the converted project.
        /// </summary>
        static XmlDocument Converted(System.Action<XmlDocument> edit)
        {
            string input = CopyOfSample(), output = input + ".new";
            XmlDocument apd = new XmlDocument();
            apd.Load(input);
            edit(apd);
            apd.Save(input);
            GwConverter.Init(DataPath(), "SI", "FX15", "V2_0");

            GwConverter converter = new GwConverter(input, output);
            converter.ConvertAPD();
            Assert.True(converter.ErrorsCount == 0, converter.GetErrorsDescription());
            converter.Save();

            apd.Load(output);
            File.Delete(input);
            File.Delete(output);
            return apd;
        }

        [Fact]
        public void GwConverterSkipsAnN2ObjectWithoutItems()
        {
            Converted(apd =>
            {
                XmlNode n2Objects = apd.SelectSingleNode("//N2Open_Device/N2Objects");
                n2Objects.AppendChild(apd.CreateElement("Item")).AppendChild(apd.CreateElement("UserName")).InnerText = "DAT";
            });
        }

        [Fact]
        public void GwConverterKeepsAGatewayObjectAlreadyInTheNewFormat()
        {
            XmlDocument apd = Converted(sample =>
            {
                XmlNode done = sample.CreateElement("O_gateway_id");
                done.InnerXml = "<UserName>GatewayDone</UserName><X_Position>0</X_Position><Y_Position>0</Y_Position>";
                Objects(sample)[0].ParentNode.AppendChild(done);
                sample.SelectSingleNode("Configuration/AppObjects/O_Macro/NumberOfObjects").InnerText = "4";
            });
            Assert.Equal(new[] { "AverageTemp", "GatewayDone", "DX1", "VAV1" },
                Objects(apd).Cast<XmlNode>().Select(n => n.SelectSingleNode("UserName").InnerText));
        }

        [Fact]
        public void GwConverterKeepsTheContinuationsOfEachMacroLink()
        {
            XmlDocument apd = Converted(sample =>
            {
                // The macro output SupplyTemp refers to the DX1 output of the old gateway object (O1) and to the average (O3).
                XmlNode macro = sample.SelectSingleNode("Configuration/AppObjects/O_Macro");
                XmlNode app = sample.CreateElement("I_AppObject");
                app.InnerXml = "<OutReferences><SupplyTemp><RefersTo>" +
                    "<Link><LinkKey>O1\\ROU\\DX1_AI1_AI</LinkKey><Continuations><Page>1</Page></Continuations></Link>" +
                    "<Link><LinkKey>O3\\ROU\\Output</LinkKey><Continuations><Page>2</Page></Continuations></Link>" +
                    "</RefersTo></SupplyTemp></OutReferences>";
                macro.InsertBefore(app, macro.SelectSingleNode("I_Configuration"));
            });
            // The average is now O1, the new DX1 object O2.
            Assert.Equal(new[] { "O1\\ROU\\Output:2", "O2\\ROU\\AI1_AI:1" },
                apd.SelectNodes("Configuration/AppObjects/O_Macro/I_AppObject/OutReferences/SupplyTemp/RefersTo/Link").Cast<XmlNode>()
                    .Select(l => l.SelectSingleNode("LinkKey").InnerText + ":" + l.SelectSingleNode("Continuations/Page")?.InnerText)
                    .OrderBy(l => l));
        }

        [Fact]
        public void GwConverterDropsATrendOnAnOutputThatNamesNoDevice()
        {
            XmlDocument apd = Converted(sample =>
            {
                // O1 is the old DX1 gateway object; no device of it is named NONE.
                XmlNode trends = sample.DocumentElement.AppendChild(sample.CreateElement("Trends_Area")).AppendChild(sample.CreateElement("Trends"));
                ((XmlElement)trends.AppendChild(sample.CreateElement("Trend"))).SetAttribute("ItemKey", "D1/O1\\ROU\\NONE_AI");
            });
            Assert.Null(apd.SelectSingleNode("Configuration/Trends_Area/Trends/Trend"));
        }

        static string[] Binds(XmlNode gwDev, string attribute)
        {
            return gwDev.SelectNodes("GwPoints/GwPoint/GwAtts/GwAtt[@Name='" + attribute + "']/GwBinds/GwBind").Cast<XmlNode>()
                .Select(b => b.Attributes["BindType"].Value + ":" + b.Attributes["ProtocolCommand"].Value + ":" + b.Attributes["Mode"].Value)
                .ToArray();
        }

        [Fact]
        public void GwConverterServerMovesTheOldDevicesToGatewayDevicesInPlace()
        {
            string file = CopyOfSample();
            // A third object, on DX1 (address 5) with no points of its own, after the VAV1 object: grouped with the first device.
            XmlDocument apd = new XmlDocument();
            apd.Load(file);
            XmlNode third = Objects(apd)[1].ParentNode.InsertAfter(Objects(apd)[0].CloneNode(true), Objects(apd)[1]);
            third.SelectSingleNode("N2Devices/*/N2Objects").RemoveAll();
            apd.Save(file);

            new GwConverterServer(DataPath()).ConvertNewGWApdFormat(file);

            apd.Load(file);
            File.Delete(file);
            XmlNodeList objects = Objects(apd);
            Assert.Equal(new[] { "Gw0", "Gw1", "Gw0", null },
                objects.Cast<XmlNode>().Select(n => n.SelectSingleNode("DevKey")?.InnerText));
            Assert.Null(objects[0].SelectSingleNode("N2Devices"));
            Assert.NotNull(objects[0].SelectSingleNode("Outputs/DX1_AI1_AI"));

            XmlNode dx = apd.SelectSingleNode("Configuration/GatewayDevices/GwDev[@Key='Gw0']");
            Assert.Equal(new[] { "DX1", "Sys91", "5", "DX" }, new[] { "Name", "Protocol", "Address", "Type" }.Select(a => dx.Attributes[a].Value));
            // The old address 0x0020 is the AI1 module (base 32) at offset 0; the port was read
            // (direction 20) in fast poll (mode 3). The attribute that was neither read nor
            // overridden is not kept.
            XmlNode ai = dx.SelectSingleNode("GwPoints/GwPoint[@ItemNum='32']/GwAtts/GwAtt");
            Assert.Equal(new[] { "DX1_AI1_AI", "0", "1", "1" }, new[] { "Name", "ID", "GwObjID", "Selected" }.Select(a => ai.Attributes[a].Value));
            Assert.Equal(new[] { "OUT:2:3" }, Binds(dx, "DX1_AI1_AI"));
            Assert.Single(dx.SelectNodes("GwPoints/GwPoint/GwAtts/GwAtt"));

            XmlNode vav = apd.SelectSingleNode("Configuration/GatewayDevices/GwDev[@Key='Gw1']");
            Assert.Equal(new[] { "1", "0" }, new[] { "Region", "ItemNum" }.Select(a => vav.SelectSingleNode("GwPoints/GwPoint").Attributes[a].Value));
            // Overridden (direction 10): the input binding, writing by override, on value change.
            Assert.Equal(new[] { "IN:1:1" }, Binds(vav, "VAV1_ZNT_AV"));
            Assert.Equal(new[] { "OUT:2:1" }, Binds(vav, "VAV1_ZNT_STAT"));
        }

        [Fact]
        public void GwConverterServerKeysTheNewDevicesAfterThoseAlreadyInGatewayDevices()
        {
            string file = CopyOfSample();
            XmlDocument apd = new XmlDocument();
            apd.Load(file);
            ((XmlElement)apd.DocumentElement.AppendChild(apd.CreateElement("GatewayDevices")).AppendChild(apd.CreateElement("GwDev"))).SetAttribute("Key", "Gw0");
            apd.Save(file);

            new GwConverterServer(DataPath()).ConvertNewGWApdFormat(file);

            apd.Load(file);
            File.Delete(file);
            Assert.Equal(new[] { "Gw1", "Gw2" }, Objects(apd).Cast<XmlNode>().Take(2).Select(n => n.SelectSingleNode("DevKey").InnerText));
            Assert.Equal(new[] { "Gw0", "Gw1DX1", "Gw2VAV1" },
                apd.SelectNodes("Configuration/GatewayDevices/GwDev").Cast<XmlElement>().Select(d => d.GetAttribute("Key") + d.GetAttribute("Name")));
        }
    }
}
