/*
 * Loads the sample application through ApdManager and checks what the loader resolves: names,
 * links, attribute values, trends, N2 regions and network devices. Several tests then save or
 * serialize in format 5 or the newer layout and load the result again to compare. Many tests patch
 * the sample text with string replacement and load it from a MemoryStream, and some assert that
 * the replacement matched. The Points, Items, Events and Regions helpers flatten an application
 * into one string, so a single Assert.Equal compares two applications.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.FX.Applications.Data;
using Xunit;

namespace ApplicationsData.Tests
{
    // FactoryRepository builds its factories unsynchronized: tests that use it run one at a time.
    [Collection("FactoryRepository")]
    public class ApdManagerTests
    {
        private static IApplication Load(string file)
        {
            // Loads from a file path. The tests that patch text call LoadApplication with a
            // MemoryStream instead, with the same ParseContext(true) and null.
            return new ApdManager().LoadApplication(file, new ParseContext(true), null);
        }

        private static IApplicationElement Object(IApplication app, string swId)
        {
            // Searches only the first device application. First throws when no element has that
            // software id, so a missing object fails the test.
            return ((IContainerElement)app.DeviceApplications[0]).AppElements.First(e => e.SwID == swId);
        }

        private static string Source(IApplicationItem item)
        {
            // The cast to ITarget throws for an item that cannot be a target. An unconnected
            // target gives null.
            ISource source = ((ITarget)item).Source;
            return (source == null) ? null : ((IApplicationItem)source).Key;
        }

        [Fact]
        public void TheSampleLoadsWithItsLinksAndSavesInBothFormats()
        {
            IApplication app = Load(Sample.File);

            Assert.Equal("AHU Sample", app.Header.Name);
            Assert.Equal(5, app.NetworkProfile.NetworkItems.Count);
            IDeviceApplication devApp = app.DeviceApplications["D1"];
            Assert.Equal("FX15", devApp.Device.Name);
            // The index-based connections of the file, resolved to the items they name.
            IApplicationItem spaceTemp = ((IApplicationElement)devApp).Inputs.First(i => i.Name == "SpaceTemp");
            // The input is fed by the first NV of the network profile, and the PID object's
            // Feedback input by the Value output of object O1.
            Assert.Equal(@"PGeneric_Profile\NVS\NV1", Source(spaceTemp));
            IApplicationItem feedback = Object(app, "O_PID_ID").Inputs.First(i => i.Name == "Feedback");
            Assert.Equal(@"D1/O1\ROU\Value", Source(feedback));
            Assert.Equal("21", Object(app, "O_PID_ID").Attributes.First(a => a.Name == "Setpoint").Value.Serialize());

            // A folder named by a new Guid under the temp path holds the two saved files.
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            string apd5 = Path.Combine(dir, "AHU5.apd");
            string apdX = Path.Combine(dir, "AHUX.apd");
            // One save uses the format 5 layout named by eFileFormat.WCIIaSsc5XP. The two-argument
            // overload writes the file that is read below as XML with Connections and AppObjects
            // elements.
            ApdManager.Save(app, apd5, eFileFormat.WCIIaSsc5XP, null);
            ApdManager.Save(app, apdX);

            // The newer format keeps the links by key and the attribute values.
            XmlDocument docX = new XmlDocument();
            docX.Load(apdX);
            // In this layout both ends of the O1 Value to O2 Feedback link are written as item
            // keys, unlike the Type and Index pairs of format 5 patched in below.
            Assert.NotNull(docX.SelectSingleNode(@"Configuration/DeviceApplications/DeviceApplication/Connections/Connection[@SourceKey='D1/O1\ROU\Value'][@TargetKey='D1/O2\RIN\Feedback']"));
            Assert.NotNull(docX.SelectSingleNode("Configuration/DeviceApplications/DeviceApplication/AppObjects/AppObject/Profile/Attributes/Attribute[@Name='Setpoint'][@Value='21']"));

            // The FX 5 file loads again into the same application.
            IApplication reloaded = Load(apd5);
            Assert.Equal(app.Header.Name, reloaded.Header.Name);
            // Each helper renders its part of the application as one ordered string. Equality
            // therefore covers keys, names, directions, type ids, values, attributes and enabled
            // event states.
            Assert.Equal(Points(app), Points(reloaded));
            Assert.Equal(Items(app), Items(reloaded));
            Assert.Equal(Events(app), Events(reloaded));
            Assert.Equal(app.DeviceApplications[0].TrendContainer.Trends.Count, reloaded.DeviceApplications[0].TrendContainer.Trends.Count);
            Directory.Delete(dir, true);
        }

        [Fact]
        public void AConnectionOfAnUnknownItemTypeOrIndexIsLeftOut()
        {
            // As the FX 5 serializer writes an item it has no type code for, and an index past the
            // device's outputs.
            string apd = File.ReadAllText(Sample.File).Replace("</Connections>\n  <Events>",
                "<Item><Source><Type>0</Type><Index>0</Index><SubIndex>0</SubIndex></Source><Target><Type>0</Type><Index>0</Index><SubIndex>0</SubIndex></Target></Item>" +
                "<Item><Source><Type>8</Type><Index>0</Index><SubIndex>9</SubIndex></Source><Target><Type>2</Type><Index>0</Index><SubIndex>0</SubIndex></Target></Item>" +
                "</Connections>\n  <Events>");
            // The first added item has type 0 at both ends, and the second sources sub-index 9 of
            // type 8. The search text ends in a bare line feed, so this check shows that the
            // file's Connections tag is followed that way by Events.
            Assert.Contains("<SubIndex>9</SubIndex>", apd);

            IApplication app = new ApdManager().LoadApplication(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(apd)), new ParseContext(true), null);

            IApplicationElement devApp = (IApplicationElement)app.DeviceApplications[0];
            // The sample's own link is unchanged and the output still has one target, so neither
            // added item became a connection.
            Assert.Equal(@"PGeneric_Profile\NVS\NV1", Source(devApp.Inputs[0]));
            Assert.Single(((ISource)devApp.Outputs[0]).Targets);
        }

        [Fact]
        public void AnN2ProfileSavedLoadsBackWithEachPointInItsRegion()
        {
            XmlDocument apd = new XmlDocument();
            apd.Load(Sample.File);
            XmlDocumentFragment n2 = apd.CreateDocumentFragment();
            // Adds two N2 points, one in region 2 and one in region 5, each tied by PointKey to an
            // NV of the generic profile.
            n2.InnerXml = "<NetworkProfiles><N2Profile>" +
                "<Region ID=\"2\"><Point Number=\"0\" SName=\"OSPPLYTM\" LName=\"nvoSupplyTemp\" PointKey=\"PGeneric_Profile\\NVS\\NV2\" /></Region>" +
                "<Region ID=\"5\"><Point Number=\"1\" SName=\"OVLVePos\" LName=\"nvoValvePos\" PointKey=\"PGeneric_Profile\\NVS\\NV3\" /></Region>" +
                "</N2Profile></NetworkProfiles>";
            // The fragment is placed right after ApplicationProfile, inside the document's root
            // element.
            apd.DocumentElement.InsertAfter(n2, apd.SelectSingleNode("Configuration/ApplicationProfile"));
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "AHUN2.apd");
            apd.Save(file);

            IApplication app = Load(file);
            // The patched file is saved over itself in format 5, so the second load reads what the
            // serializer wrote.
            ApdManager.Save(app, file, eFileFormat.WCIIaSsc5XP, null);
            IApplication reloaded = Load(file);
            Directory.Delete(dir, true);

            // The file's region IDs are the region numbers: 2 binary inputs, 5 analog data (float).
            Assert.Equal("Region_2 nvoSupplyTemp 0|Region_5 nvoValvePos 1", Regions(app));
            // Both loads must list the same points in the same regions with the same object
            // numbers.
            Assert.Equal(Regions(app), Regions(reloaded));
        }

        /// <summary>
        /// A plain N2 profile from the N2 factory synchronizes with the application: a point in its item's own
        /// region takes the application's item, one in a region its item may not use is dropped.
        /// </summary>
        [Fact]
        public void APlainN2ProfileFromTheFactorySynchronizesWithTheApplication()
        {
            IApplication app = Load(Sample.File);
            // A second load gives items that belong to another application instance. The
            // Assert.Same below therefore shows that Synchronize replaced the point's item with
            // the application's own.
            INetworkProfile other = Load(Sample.File).NetworkProfile;
            IN2Factory factory = JALBERIO.FX.Common.FactoryRepository.GetFactory<IN2Factory>();
            IN2Profile n2 = factory.CreateN2Profile();
            // adf is region 5 and bi region 2. NV3 goes to region 5 and NV2 to region 2, both with
            // object number 0.
            IN2Region adf = n2.GetN2Region(eN2Type.Region_5), bi = n2.GetN2Region(eN2Type.Region_2);
            adf.AddPoint(factory.CreateN2Point(adf, "nvoValvePos", "OVLVePos", 0, other.RetrieveItem("PGeneric_Profile\\NVS\\NV3")));
            bi.AddPoint(factory.CreateN2Point(bi, "nvoSupplyTemp", "OSPPLYTM", 0, other.RetrieveItem("PGeneric_Profile\\NVS\\NV2")));

            n2.Synchronize(app);

            // Only the region 5 point remains, so the region 2 point for NV2 was dropped.
            Assert.Equal("Region_5 nvoValvePos 0", string.Join("|", n2.Regions.SelectMany(r => r.Points.Select(p => "Region_" + (int)r.Index + " " + p.LongName + " " + p.ObjectNumber))));
            Assert.Same(app.NetworkProfile.RetrieveItem("PGeneric_Profile\\NVS\\NV3"), n2.AllN2Points.Single().Item);
        }

        [Fact]
        public void ATrendOnAnObjectOutputFindsItsItem()
        {
            // The trends builder looks the key up among the network items and the objects' items.
            string apd = File.ReadAllText(Sample.File).Replace("<Trend ItemKey=\"PGeneric_Profile\\NVS\\NV2\"", "<Trend ItemKey=\"D1/O1\\ROU\\Value\"");
            // This check proves that the first trend of the sample now names the Value output of
            // object O1 instead of an NV.
            Assert.Contains("<Trend ItemKey=\"D1/O1", apd);

            IApplication app = new ApdManager().LoadApplication(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(apd)), new ParseContext(true), null);

            // The trend holds the very output instance of the O_AI_ID object, not an equal copy.
            Assert.Same(Object(app, "O_AI_ID").Outputs.First(o => o.Name == "Value"), app.DeviceApplications[0].TrendContainer.Trends[0].TrendedItem);
        }

        [Fact]
        public void SerializeKeepsANameWithNonAsciiCharacters()
        {
            string apd = File.ReadAllText(Sample.File).Replace("<Name>AHU Sample</Name>", "<Name>Lüftung Süd</Name>");
            IApplication app = new ApdManager().LoadApplication(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(apd)), new ParseContext(true), null);

            // The serialized output goes straight back into LoadApplication without a file, so the
            // round trip shows that the name survives the serializer's encoding.
            IApplication reloaded = new ApdManager().LoadApplication(ApdManager.Serialize(app, eFileFormat.WCIIaSsc5XP, null, null), new ParseContext(true), null);

            Assert.Equal("Lüftung Süd", reloaded.Header.Name);
        }

        [Fact]
        public void AMacroOutputFeedingTwoNetworkOutputsSavesInFormat5()
        {
            // The macro's SupplyTemp also feeds a fourth NV: neither NV has a compatibility list of its own.
            string apd = File.ReadAllText(Sample.File).Replace("  </ApplicationProfile>",
                "    <ApPoint Key=\"PGeneric_Profile\\NVS\\NV4\" Name=\"nvoSupplyTemp2\" Direction=\"Out\" Type=\"105\"><ExtendedInfo Location=\"400;160\" ExportIndex=\"3\" /></ApPoint>\n  </ApplicationProfile>").Replace("</Connections>\n  <Events>",
                "<Item><Source><Type>8</Type><Index>0</Index><SubIndex>0</SubIndex></Source><Target><Type>2</Type><Index>3</Index><SubIndex>0</SubIndex></Target></Item></Connections>\n  <Events>");
            // The added NV4 has Type 105 and is fed by the macro's first output, alongside the NV
            // the sample already connects to it.
            IApplication app = new ApdManager().LoadApplication(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(apd)), new ParseContext(true), null);

            XmlDocument doc = new XmlDocument();
            doc.Load(ApdManager.Serialize(app, eFileFormat.WCIIaSsc5XP, null, null));

            // The list is written under the macro output SupplyTemp, and its text is NV4's type,
            // 105.
            Assert.Equal("105", doc.SelectSingleNode("//OutReferences/SupplyTemp/SNVTCompatibilityList").InnerText);
        }

        [Fact]
        public void ALabelFontSizeWithADecimalPointLoadsOnACommaCulture()
        {
            string apd = File.ReadAllText(Sample.File).Replace("</Configuration>", "<Labels><Label><Text>AHU</Text><Position>0,0,80,20</Position>" +
                "<TextAlignement>0</TextAlignement><FontName>Arial</FontName><FontSize>8.25</FontSize><FontStyle>Regular</FontStyle>" +
                "<BorderStyle>Solid</BorderStyle><BorderColor>-16777216</BorderColor></Label></Labels></Configuration>");
            System.Globalization.CultureInfo culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // Under de-DE the comma is the decimal separator, so 8.25 only loads as 8.25f if the
            // loader reads it independently of the current culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                IApplication app = new ApdManager().LoadApplication(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(apd)), new ParseContext(true), null);

                Assert.Equal(8.25f, ((JALBERIO.Common.Drawing.IGraphicLabel)((IContainerElement)app).GraphicElements.Single()).Font.Size);
            }
            finally
            {
                // Restores the thread's culture so that other tests on this thread parse as
                // before.
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void ARemoteDisplayOfAFormat5FileIsADeviceOfTheNetwork()
        {
            // DisplaySample.apd sits beside the sample file. Its DisplayType and Type change from
            // 0 to 1, and the Contains check proves that the replacement matched.
            string apd = File.ReadAllText(Path.Combine(Path.GetDirectoryName(Sample.File), "DisplaySample.apd")).Replace("DisplayType=\"0\" Type=\"0\"", "DisplayType=\"1\" Type=\"1\"");
            Assert.Contains("Type=\"1\"", apd);

            IApplication app = new ApdManager().LoadApplication(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(apd)), new ParseContext(true), null);

            // The devices are compared in order: the FX device first, then the display.
            Assert.Equal(new[] { "FXDevice", "RemoteDisplay" }, app.NetworkStructure.AllNetworkDevices.Select(d => d.DeviceType.ToString()));
        }

        [Fact]
        public void ARoomSensorOfAFormat5FileIsARoomSensorOfTheNetwork()
        {
            // Adds an O_NRMSENS_ID object named RoomSensor, with physical address 200, right after
            // the PID object.
            string apd = File.ReadAllText(Path.Combine(Path.GetDirectoryName(Sample.File), "DisplaySample.apd")).Replace("          </O_PID_ID>",
                "          </O_PID_ID>\n          <O_NRMSENS_ID><UserName>RoomSensor</UserName><X_Position>450</X_Position><Y_Position>60</Y_Position><Attributes><PhisicalAddress>200</PhisicalAddress></Attributes></O_NRMSENS_ID>");
            Assert.Contains("O_NRMSENS_ID", apd);

            IApplication app = new ApdManager().LoadApplication(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(apd)), new ParseContext(true), null);

            Assert.Equal(new[] { "FXDevice", "RoomSensor" }, app.NetworkStructure.AllNetworkDevices.Select(d => d.DeviceType.ToString()));
        }

        private static string Regions(IApplication app)
        {
            IN2Profile n2 = (IN2Profile)app.NetworkProfile.GetProtocolProfile(eProtocolProfiles.N2Open);
            // Each N2 point gives its region number, long name and object number, in region order
            // and joined by '|'.
            return string.Join("|", n2.Regions.SelectMany(r => r.Points.Select(p => "Region_" + (int)r.Index + " " + p.LongName + " " + p.ObjectNumber)));
        }

        private static string Points(IApplication app)
        {
            // A null value renders as empty, so items without a value still compare.
            return string.Join("|", app.NetworkProfile.NetworkItems.Select(i => i.Key + " " + i.Name + " " + i.Direction + " " + i.Type.NumericID + " " + (i.Value == null ? "" : i.Value.Serialize())));
        }

        private static string Items(IApplication app)
        {
            IContainerElement devApp = (IContainerElement)app.DeviceApplications[0];
            string items = string.Join("|", devApp.Inputs.Concat(devApp.Outputs).Select(i => i.Key + " " + i.Type.NumericID));
            foreach (IApplicationElement obj in devApp.AppElements)
            {
                // Each object adds its key, software id, user name and attributes after the inputs
                // and outputs, in AppElements order.
                items += "|" + obj.Key + " " + obj.SwID + " " + obj.UserName + " " + string.Join(",", obj.Attributes.Select(a => a.Name + "=" + a.Value.Serialize()));
            }
            return items;
        }

        private static string Events(IApplication app)
        {
            // Only enabled states count, each written as its value followed by its display name.
            // The cast throws for an event that is not an ILogicEvent.
            return string.Join("|", app.DeviceApplications[0].Events.Select(e => e.Name + " " + e.Type + " " + e.EventKey + " " + string.Join(",", ((ILogicEvent)e).States.Where(s => s.IsEnabled).Select(s => s.Value + s.DisplayName))));
        }
    }
}
