using System.IO;
using System.Linq;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Common;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.LON;
using Xunit;

namespace ProfilesLonN2.Tests
{
    public class LonProfileTests
    {
        /// <summary>
        /// The application asks the LON factory plug-in for a FastMap profile of its network
        /// profile, then for the XIF of the FX15 card.
        /// </summary>
        [Fact]
        public void FactoryMapsTheSampleApplicationAndWritesItsXif()
        {
            NetworkProfile net = Sample.NetworkProfile();
            ILONFactory factory = FactoryRepository.GetFactory<ILONFactory>();

            ILONProfile lon = factory.CreateLONProfileFastMap("FX15", eMeasureSystem.SI, net);

            // The card's system NV comes first; the always-created heartbeat CPs lead the CPs.
            Assert.Equal(new[] { "nvoFileDirectory", "nviSpaceTemp", "nvoSupplyTemp", "nvoValvePos" }, lon.NVItems.Select(nv => nv.Name));
            Assert.Equal(new[] { 0, 1, 2, 3 }, lon.NVItems.Select(nv => nv.LONIndex));
            Assert.Equal(new[] { "nciSndHrtBt", "nciRcvHrtBt", "cpnciSetpoint", "cpnciHvacMode" }, lon.CPItems.Select(cp => cp.Name));
            Assert.Same(net.RetrieveItem("PGeneric_Profile\\NVS\\NV1"), lon.NVItems[1].NetworkItem);
            Assert.Equal("@1|2", lon.NVItems[2].SelfDocumentation);

            string file = Sample.TempFile(".XIF");
            Assert.Equal(file, factory.CreateXifBuilder(DBConnections.GetInstance(), file, "FX15").Save(net, lon));

            string[] lines = File.ReadAllLines(file);
            string[] vars = lines.Where(l => l.StartsWith("VAR ")).ToArray();
            Assert.Equal(62, vars.Length);
            int at = System.Array.IndexOf(lines, "VAR nvoSupplyTemp 2 0 0 0");
            Assert.Equal(new[] { "1 2", "\"@1|2\"", "105 * 1" }, lines.Skip(at + 1).Take(3));
            Assert.Equal("VAR unused 61 0 0 0", vars[61]);
            Assert.Equal(string.Join(":", Enumerable.Range(0, 8).Select(i => lon.ProgramID.ToString().Substring(2 * i, 2))), lines[lines.ToList().IndexOf("*") + 1]);
            Assert.Equal(4, lines.Count(l => l.StartsWith("CP ")));
        }

        /// <summary>
        /// The LON section the builder writes into the application is what the application loader
        /// builds the profile from again, bound to the same application points.
        /// </summary>
        [Fact]
        public void LoaderRebuildsTheProfileTheBuilderSaved()
        {
            NetworkProfile net = Sample.NetworkProfile();
            LONProfileBuilder builder = new LONProfileBuilder(Sample.Types(), MeasureSystem.SI, "FX15");
            LONProfile lon = (LONProfile)builder.Build(net);

            XmlElement saved = (XmlElement)builder.Save(lon);
            LONProfile loaded = (LONProfile)new LONProfileBuilder(Sample.Types()).Build(net, saved);

            Assert.Equal(eLONProfileType.FastMap, loaded.Type);
            Assert.Equal(lon.NVItems.Select(nv => nv.Name + "/" + nv.LONIndex + "/" + nv.SelfDocumentation), loaded.NVItems.Select(nv => nv.Name + "/" + nv.LONIndex + "/" + nv.SelfDocumentation));
            Assert.Equal(lon.CPItems.Select(cp => cp.Name), loaded.CPItems.Select(cp => cp.Name));
            Assert.Equal(new[] { 1, 2, 3 }, loaded.NVItems.Skip(1).Select(nv => ((LONNetworkNV)nv).FBIndex));
            Assert.Same(net.RetrieveItem("PGeneric_Profile\\CPS\\CP1"), loaded.CPItems[2].NetworkItem);
            Assert.Equal(21.0, ((JALBERIO.Common.Types.INumericValue)loaded.CPItems[2].Value).ToNumeric());
            Assert.True(loaded.CPItems[1] is LONNetworkTuningCP);
            Assert.Same(loaded.CPItems[1], loaded.GetReceiveHeartBeatVariable());
        }

        /// <summary>
        /// CP values the user types are differences: converting between measure systems scales
        /// them and drops the units' offset (9 °F of difference are 5 °C).
        /// </summary>
        [Fact]
        public void HelperConvertsValueDifferencesBetweenMeasureSystems()
        {
            Sample.Types();
            ILONFactory factory = FactoryRepository.GetFactory<ILONFactory>();
            ILONProfileHelper helper = factory.CreateLONProfileHelper(factory.CreateLONProfile("FX15", "9000110600040415", "", eLONPluginMode.FastMap, "", ""), eMeasureSystem.US);
            JALBERIO.Common.Types.INumericType temp = (JALBERIO.Common.Types.INumericType)JALBERIO.Common.Types.TypeBuilder.GetInstance().Build("105");

            Assert.Equal(5.0, helper.ConvertFromMeasureSystemToInternalValue(eMeasureSystem.US, temp, 9.0), 6);
        }

        /// <summary>
        /// The card holds 62 NVs: FastMap maps application NVs until the profile would exceed
        /// that, and the validator reports a profile beyond it.
        /// </summary>
        [Fact]
        public void NVsBeyondTheCardLimitAreLeftOut()
        {
            Sample.Types();
            IProfileFactory profiles = FactoryRepository.GetFactory<IProfileFactory>();
            INetworkProfile net = profiles.CreateNetworkProfile();
            JALBERIO.Common.Types.IType temp = JALBERIO.Common.Types.TypeBuilder.GetInstance().Build("105");
            for (int i = 0; i < 70; i++)
                net.AddItem(profiles.CreateNetworkItem(eStorageType.Volatile, "nvoTemp" + i, temp, eDirection.Output));

            ILONProfile lon = FactoryRepository.GetFactory<ILONFactory>().CreateLONProfileFastMap("FX15", eMeasureSystem.SI, net);

            Assert.Equal(62, lon.NVItems.Count);
            Assert.Equal("nvoTemp60", lon.NVItems[61].Name);
            Assert.True(new LONProfileValidator(lon).IsValid());

            LONNetworkNV extra = new LONNetworkNV();
            extra.Name = "nvoExtra";
            extra.Type = temp;
            extra.OnTheNetwork = true;
            lon.NVItems.Add(extra);
            LONProfileValidator validator = new LONProfileValidator(lon);
            Assert.False(validator.IsValid());
            Assert.Equal(LONProfileValidator.MAX_NUM_NV, validator.GetErrorCode());
            Assert.Contains("actual number of NVs is 63 while the maximum allowed is 62", validator.GetErrorMessage());

            // An NV off the network does not count.
            extra.OnTheNetwork = false;
            Assert.True(new LONProfileValidator(lon).IsValid());
        }
    }
}
