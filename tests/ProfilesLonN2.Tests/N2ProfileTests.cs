using System.IO;
using System.Linq;
using System.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Common;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.N2;
using Xunit;

namespace ProfilesLonN2.Tests
{
    public class N2ProfileTests
    {
        static string Points(IN2Profile profile)
        {
            return string.Join(";", profile.Regions.SelectMany(r => r.Points.OrderBy(p => p.ObjectNumber)
                .Select(p => r.Name + "-" + p.PRNNumber + " " + p.LongName + " " + p.ShortName)));
        }

        static string Points(IPRNProfile prn)
        {
            return string.Join(";", prn.Regions.SelectMany(r => r.Points.Select(p => r.Name + "-" + p.ObjectNumber + " " + p.LongName + " " + p.ShortName)));
        }

        /// <summary>
        /// The N2 profile of the sample application is written as a .PRN through the factory and
        /// read back by its parser; the shipped FX15.PRN is that file.
        /// </summary>
        [Fact]
        public void SampleProfileIsWrittenAsPrnAndReadBack()
        {
            NetworkProfile net = Sample.NetworkProfile();
            IN2Factory factory = FactoryRepository.GetFactory<IN2Factory>();
            IN2FXProfile n2 = new N2FXProfileBuilder("FX15", "V2_0").Build(net);
            Assert.Equal("ADF-1 nviSpaceTemp ISPCTemp;ADF-2 nvoSupplyTemp OSPPLYTM;ADF-3 nvoValvePos OVLVePos;ADF-4 nciSetpoint PSTPoint;ADI-1 nciHvacMode PHVCMode", Points(n2));

            // The N2 tool lets a point move to another region of the device.
            IN2Point valve = n2.GetPointFromKey("PGeneric_Profile\\NVS\\NV3");
            n2.GetN2Region(eN2Type.Region_5).RemovePoint(valve);
            valve.Region = n2.GetN2Region(eN2Type.Region_3);
            valve.Region.AddPoint(valve);

            string file = Sample.TempFile(".PRN");
            IPRNBuilder builder = factory.CreatePRNBuilder(n2);
            builder.FileName = file;
            builder.DeviceName = "FX15";
            builder.ApplicationName = "AHU Sample";
            builder.MeasureSystem = eMeasureSystem.SI;
            Assert.True(builder.Write());

            IPRNProfile prn = factory.CreatePRNParser(file).GetPRNProfile();
            Assert.Equal(new[] { "FX15", "AHU Sample", "Metric" }, new[] { prn.Header.DeviceName, prn.Header.ApplicationName, prn.Header.EngineeringUnits });
            Assert.Equal(Points(n2), Points(prn));
            Assert.True(prn.Regions[1].Points[0].Direction == eDirection.Input && prn.Regions[1].Points[1].Direction == eDirection.Output);
            Assert.Equal("degC", prn.Regions[1].Points[0].UoMLabel);

            IPRNProfile shipped = factory.CreatePRNParser(Path.Combine(Sample.Data, "Samples", "FX15.PRN")).GetPRNProfile();
            Assert.Equal("AHU Sample", shipped.Header.ApplicationName);
            Assert.Equal(Points(new N2FXProfileBuilder("FX15", "V2_0").Build(net)), Points(shipped));
        }

        /// <summary>
        /// Two configuration points whose names differ only in their prefix (cpT, nciT) get the same short short name:
        /// the second keeps it with its region and position appended, and both are mapped.
        /// </summary>
        [Fact]
        public void ShortNamesThatCollideAreMadeUnique()
        {
            NetworkProfile net = Sample.NetworkProfile();
            IType type = net.RetrieveItem("PGeneric_Profile\\CPS\\CP1").Type;
            net.AddItem(new NetworkCP("cpT", type) { Key = "PGeneric_Profile\\CPS\\CP8" });
            net.AddItem(new NetworkCP("nciT", type) { Key = "PGeneric_Profile\\CPS\\CP9" });

            IN2FXProfile n2 = new N2FXProfileBuilder("FX15", "V2_0").Build(net);

            Assert.Equal("PT PTADF_5", n2.GetPointFromKey("PGeneric_Profile\\CPS\\CP8").ShortName + " " + n2.GetPointFromKey("PGeneric_Profile\\CPS\\CP9").ShortName);
        }

        /// <summary>
        /// A .PRN with a Key column after Units, whose point lines with units end at them (no
        /// trailing blanks up to the Key column), is read with its units.
        /// </summary>
        [Fact]
        public void PrnWithAKeyColumnAndLinesEndingAtTheirUnitsIsReadBack()
        {
            string file = Sample.TempFile(".PRN");
            File.WriteAllLines(file, File.ReadAllLines(Path.Combine(Sample.Data, "Samples", "FX15.PRN"))
                .Select(l => l.Contains("Short Name   Units") ? l + "Key" : l.Contains("ADF") ? l.TrimEnd() : l));

            IPRNProfile prn = FactoryRepository.GetFactory<IN2Factory>().CreatePRNParser(file).GetPRNProfile();

            Assert.Equal("ADF-1 nviSpaceTemp ISPCTemp;ADF-2 nvoSupplyTemp OSPPLYTM;ADF-3 nvoValvePos OVLVePos;ADF-4 nciSetpoint PSTPoint;ADI-1 nciHvacMode PHVCMode", Points(prn));
            Assert.Equal("ADF:degC,ADF:degC,ADF:%,ADF:degC,ADI:", string.Join(",", prn.Regions.SelectMany(r => r.Points.Select(p => r.Name + ":" + p.UoMLabel))));
        }

        /// <summary>
        /// Regions of the FX15 N2 configuration: an output may be exposed in a region its type lists
        /// (AI for temperatures), an input may not; AI holds at most 32 points.
        /// </summary>
        [Fact]
        public void SavedPointsAreLoadedOnlyIntoRegionsTheDeviceAllows()
        {
            NetworkProfile net = Sample.NetworkProfile();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<N2Profile>" +
                "<Region ID=\"1\"><Point Number=\"0\" SName=\"OSPPLYT\" LName=\"nvoSupplyTemp\" PointKey=\"PGeneric_Profile\\NVS\\NV2\" />" +
                "<Point Number=\"1\" SName=\"ISPCTMP\" LName=\"nviSpaceTemp\" PointKey=\"PGeneric_Profile\\NVS\\NV1\" /></Region>" +
                "<Region ID=\"6\"><Point Number=\"0\" SName=\"PHVCMD\" LName=\"nciHvacMode\" PointKey=\"PGeneric_Profile\\CPS\\CP2\" /></Region>" +
                "</N2Profile>");

            IN2FXProfile n2 = new N2FXProfileBuilder("FX15", "V2_0").Build(net, doc.DocumentElement);
            Assert.Equal("AI-1 nvoSupplyTemp OSPPLYT;ADI-1 nciHvacMode PHVCMD", Points(n2));
            Assert.True(n2.UsingCOS);
            Assert.Equal(32, n2.GetN2Region(eN2Type.Region_1).RegionCapabilities.MaxPointsSupported);
            Assert.Equal(255, n2.GetN2Region(eN2Type.Region_5).RegionCapabilities.MaxPointsSupported);

            // Saved and loaded again as the application does, without the device.
            XmlElement saved = (XmlElement)new N2FXProfileBuilder("FX15", "V2_0").Save(n2);
            Assert.Equal("ADI-1 nciHvacMode PHVCMD", Points(new N2FXProfileBuilder().Build(net, saved)));
        }
    }
}
