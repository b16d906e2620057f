using System.Linq;
using JALBERIO.Common.Skin;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.N2;
using JALBERIO.FX.Profiles.Skin;
using Xunit;

namespace ProfilesLonN2.Tests
{
    public class SkinProfileTests
    {
        /// <summary>
        /// The skin profile of the sample application: one item per network item, with its
        /// Express reference and, once the N2 profile is attached, its N2 point.
        /// </summary>
        [Fact]
        public void SkinProfileReferencesTheApplicationAndItsN2Points()
        {
            NetworkProfile net = Sample.NetworkProfile();
            net.ProtocolProfile = new N2FXProfileBuilder("FX15", "V2_0").Build(net);

            ISkinProfile skin = SkinProfileBuilder.Build(net);

            Assert.Equal(new[] { "nviSpaceTemp", "nvoSupplyTemp", "nvoValvePos", "nciSetpoint", "nciHvacMode" }, skin.SkinItems.Select(i => i.Name));
            Assert.Equal(new[] { "apd://nv?index=0", "apd://nv?index=1", "apd://nv?index=2", "apd://cp?index=0", "apd://cp?index=1" }, skin.SkinItems.Select(i => i.ExpressRef));
            Assert.Equal(new[] { "n2://prn?adf-1", "n2://prn?adf-2", "n2://prn?adf-3", "n2://prn?adf-4", "n2://prn?adi-1" }, skin.SkinItems.Select(i => i.N2Ref));
            Assert.Equal(new[] { "numeric", "numeric" }, skin.SkinItems.Take(2).Select(i => i.SkinType));
        }
    }
}
