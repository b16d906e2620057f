using System;
using System.IO;
using System.Linq;
using System.Xml;
using System.Windows.Forms;
using ApdConverter;
using ApdConverterInterop;
using PlugIns.Tests;
using JALBERIO.Common;
using JALBERIO.Common.Network.LON;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.Types;
using Xunit;

namespace Converters.Tests
{
    public class ApdConverterTests
    {
        private static readonly string Data = Path.Combine(Path.GetDirectoryName(typeof(ApdConverterTests).Assembly.Location), "Data");

        private static string CopyToTemp(string sample)
        {
            string dir = Path.Combine(Path.GetTempPath(), "apdconv_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, sample);
            File.Copy(Path.Combine(Data, "Samples", sample), file);
            return file;
        }

        private static ApdConverterServer Server(string file)
        {
            ApdConverterServer server = new ApdConverterServer(DBConnections.CreateInstance(Data));
            server.OldApdFile = file;
            server.NewApdFile = file;
            return server;
        }

        /// <summary>
        /// The LON application of FX Builder 3 is converted in place, the original kept in Backup:
        /// the points and the LON profile load with the current builders, bound to each other, and
        /// the events and trends refer to the new point keys.
        /// </summary>
        [Fact]
        public void ServerConvertsTheOldLonApplication()
        {
            string file = CopyToTemp("AHUSampleV3.apd");

            Server(file).Convert(eConversionType.LON, true, "");

            Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(file), "Backup", "AHUSampleV3_old.apd")));
            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            Assert.EndsWith(" 4.0.0", doc.SelectSingleNode("Configuration/Tool").InnerText);
            Assert.Null(doc.SelectSingleNode("Configuration/Profile"));

            TypeBuilderEx types = TypeBuilderEx.GetInstance(Path.Combine(Data, "Types", "SNVTs.xml"));
            NetworkProfile net = new ApdNewNetworkProfileBuilder(types).Build(file);
            Assert.Equal(new[] { "nviSpaceTemp", "nvoSupplyTemp", "nvoValvePos" }, net.NVs.Select(nv => nv.Name));
            Assert.Equal(new[] { "P1", "P2", "P3", "P4", "P5" }, net.NetworkItems.Select(i => i.PointKey));
            Assert.Equal("21", net.RetrieveItem("P4").Value.ToString());

            LONProfile lon = (LONProfile)new LONProfileBuilder(types).Build(net, (XmlElement)doc.SelectSingleNode(LONProfileBuilder.XML_LONPROFILE_FULL));
            Assert.Equal(eLONProfileType.BackwardCompatibility, lon.Type);
            Assert.Equal("9000110600040415", lon.ProgramID.ToString());
            Assert.Equal(new[] { "nviSpaceTemp", "nvoSupplyTemp", "nvoValvePos" }, lon.NVItems.Select(nv => nv.Name));
            Assert.Same(net.RetrieveItem("P2"), lon.NVItems[1].NetworkItem);

            Assert.Equal("P2", doc.SelectSingleNode("Configuration/Events/Event/@ItemKey").Value);
            Assert.Equal(new[] { "P2", "P1" }, doc.SelectNodes("Configuration/Trends_Area/Trends/Trend/@ItemKey").Cast<XmlNode>().Select(a => a.Value));
            Assert.Equal("P5", doc.SelectSingleNode("Configuration/Trends_Area/Trends/Trend/StartCondition/@ItemKey").Value);
        }

        /// <summary>
        /// FX Builder's call (FxBuilderHost's convert verb): in the converter's window the user picks LON and clicks
        /// Convert; the file is converted in place and LaunchConverter says so.
        /// </summary>
        [Fact]
        public void ConversionManagerConvertsThroughItsWindow()
        {
            string file = CopyToTemp("AHUSampleV3.apd");
            ApdConversionManager manager = new ApdConversionManager();
            manager.Init(Data);

            Host.WhenShown<FrmApdConverter>(form =>
            {
                Host.Find<RadioButton>(form, "rbLON").PerformClick();
                Host.Find<Button>(form, "btnConvert").PerformClick();
            });
            Assert.Equal((int)FormResult.ConversionDone, manager.LaunchConverter(file));
            Host.ThrowIfFailed();

            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            Assert.EndsWith(" 4.0.0", doc.SelectSingleNode("Configuration/Tool").InnerText);
            Assert.NotNull(doc.SelectSingleNode("Configuration/NetworkProfiles/LONProfile"));
        }

        /// <summary>
        /// A web page showing one point twice is converted with the file: both of its variables take the new key.
        /// </summary>
        [Fact]
        public void WebPageWithAPointTwiceIsConverted()
        {
            string file = CopyToTemp("AHUSampleV3.apd");
            XmlDocument old = new XmlDocument();
            old.Load(file);
            XmlElement web = old.CreateElement("Web_Area");
            web.InnerXml = "<PAGE><VARIABLE><GlobalKey>PAHU\\NVS\\NV2</GlobalKey></VARIABLE><VARIABLE><GlobalKey>PAHU\\NVS\\NV2</GlobalKey></VARIABLE></PAGE>";
            old.DocumentElement.AppendChild(web);
            old.Save(file);

            Server(file).Convert(eConversionType.LON, true, "");

            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            Assert.EndsWith(" 4.0.0", doc.SelectSingleNode("Configuration/Tool").InnerText);
            Assert.Equal(new[] { "P2", "P2" }, doc.SelectNodes("Configuration/Web_Area/PAGE/VARIABLE/GlobalKey").Cast<XmlNode>().Select(k => k.InnerText));
        }

        /// <summary>
        /// A file of 4.0 or later is not converted: the server throws and leaves the file as it is.
        /// </summary>
        [Fact]
        public void NewFileIsNotConverted()
        {
            string file = CopyToTemp("AHUSample.apd");
            string before = File.ReadAllText(file);

            Assert.Throws<ApdConversionException>(() => Server(file).Convert(eConversionType.NO_PROTOCOL, true, ""));

            Assert.Equal(before, File.ReadAllText(file));
            Assert.False(Directory.Exists(Path.Combine(Path.GetDirectoryName(file), "Backup")));
        }
    }
}
