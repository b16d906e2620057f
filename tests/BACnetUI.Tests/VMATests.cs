/*
 * Checks that FxVMAUtils.ReadFxVMAConfigFile fills all three ref arguments from its configuration,
 * expecting the family "0x0A01", a factor of 1.0 and a settling time of 10.
 */
using System.Collections.Generic;
using JALBERIO.CommPro.VMA;
using Xunit;

namespace BACnetUI.Tests
{
    public class VMATests
    {
        [Fact]
        public void BoxFlowTestConfigurationNamesTheVMAFamiliesAndTiming()
        {
            // The list starts null, so Contains can pass only if the call assigns a filled list
            // through the ref.
            List<string> families = null;
            float factor = 0;
            int settlingTime = 0;

            FxVMAUtils.ReadFxVMAConfigFile(ref families, ref factor, ref settlingTime);

            Assert.Contains("0x0A01", families);
            Assert.Equal(1.0f, factor);
            Assert.Equal(10, settlingTime);
        }
    }
}
