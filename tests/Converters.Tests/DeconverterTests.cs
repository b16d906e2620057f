using System;
using System.IO;
using System.Linq;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.UoM;
using JALBERIO.FX.AppDeconverter;
using JALBERIO.FX.Deconverter.Interop;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.Types;
using Xunit;

namespace Converters.Tests
{
    public class DeconverterTests
    {
        private static readonly string Data = Path.Combine(Path.GetDirectoryName(typeof(DeconverterTests).Assembly.Location), "Data");
        private static readonly string Snvts = Path.Combine(Data, "Types", "SNVTs.xml");

        /// <summary>
        /// A copy of the sample application with the LON section the FX Builder saves for its
        /// points (the default FastMap profile of the FX15).
        /// </summary>
        private static string SampleWithLonProfile()
        {
            DBConnections.CreateInstance(Data);
            TypeBuilderEx types = TypeBuilderEx.GetInstance(Snvts);
            XmlDocument doc = new XmlDocument();
            doc.Load(Path.Combine(Data, "Samples", "AHUSample.apd"));
            NetworkProfile net = new ApdNewNetworkProfileBuilder(types).Build((XmlElement)doc.SelectSingleNode("//Configuration/ApplicationProfile"));
            LONProfileBuilder builder = new LONProfileBuilder(types, MeasureSystem.SI, "FX15");
            XmlElement profiles = doc.CreateElement("NetworkProfiles");
            profiles.AppendChild(doc.ImportNode(builder.Save((LONProfile)builder.Build(net)), true));
            doc.DocumentElement.InsertAfter(profiles, doc.SelectSingleNode("//Configuration/ApplicationProfile"));

            string file = Path.Combine(Path.GetTempPath(), "deconv_" + Guid.NewGuid().ToString("N") + ".apd");
            doc.Save(file);
            return file;
        }

        /// <summary>
        /// The host sets the SNVT file and asks for the old profile (FxBuilderHost's deconvert verb): the
        /// LON NVs and CPs in LON index order, with their SNVT types, directions and CP values. An
        /// application without a LON profile, or no file, fails the call with a message that says so.
        /// </summary>
        [Fact]
        public void InteropGivesTheOldProfileOfTheApplication()
        {
            string file = SampleWithLonProfile();
            InteropAPDDeconverter deconverter = new InteropAPDDeconverter();
            deconverter.SNVTFile = Snvts;

            XmlDocument old = new XmlDocument();
            old.LoadXml(deconverter.ConvertToOldProfileFormat(file));

            XmlElement p = old.DocumentElement;
            Assert.Equal("Profile", p.Name);
            Assert.Equal(16, p.SelectSingleNode("ProgramID").InnerText.Length);
            Assert.Equal(new[] { "nvoFileDirectory", "nviSpaceTemp", "nvoSupplyTemp", "nvoValvePos" }, p.SelectNodes("NVs/*").Cast<XmlNode>().Select(n => n.Name));
            Assert.Equal("Input", p.SelectSingleNode("NVs/nviSpaceTemp/Direction").InnerText);
            Assert.Equal("Output", p.SelectSingleNode("NVs/nvoValvePos/Direction").InnerText);
            Assert.Equal("81", p.SelectSingleNode("NVs/nvoValvePos/SNVTType").InnerText);
            Assert.Equal("@1|2", p.SelectSingleNode("NVs/nvoSupplyTemp/SISD").InnerText);
            Assert.Equal("21", p.SelectSingleNode("CPs/cpnciSetpoint/Value").InnerText);
            Assert.Equal("1", p.SelectSingleNode("CPs/cpnciHvacMode/Value").InnerText);

            Assert.Contains("no LON profile", Assert.Throws<ApdFormatException>(() =>
                deconverter.ConvertToOldProfileFormat(Path.Combine(Data, "Samples", "AHUSample.apd"))).Message);
            Assert.Contains("does not exist", Assert.Throws<ApdFormatException>(() =>
                deconverter.ConvertToOldProfileFormat(file + ".missing")).Message);
        }

        /// <summary>
        /// The engine of the LON download gives the whole file in the old format: the old Profile in
        /// place of the application points and network profiles, the export kept, the old tool.
        /// </summary>
        [Fact]
        public void EngineWritesTheOldFormatFile()
        {
            string file = SampleWithLonProfile();
            string tmpDir = Path.Combine(Path.GetTempPath(), "AppDeconverter_" + Guid.NewGuid().ToString("N"));

            XmlElement root = Engine.Deconvert(file, Snvts, tmpDir);

            Assert.Equal("FXBuilder 3.0.0.0", root.SelectSingleNode("Tool").InnerText);
            Assert.Null(root.SelectSingleNode("ApplicationProfile"));
            Assert.Null(root.SelectSingleNode("NetworkProfiles"));
            Assert.Equal(4, root.SelectNodes("Profile/NVs/*").Count);
            Assert.Equal("00850020040100000000000100000000000000000000000000000000000000220000", root.SelectSingleNode("Export/Header").InnerText);
            XmlDocument written = new XmlDocument();
            written.Load(Path.Combine(tmpDir, Path.GetFileName(file)));
            Assert.Equal(root.OuterXml, written.DocumentElement.OuterXml);
        }
    }
}
