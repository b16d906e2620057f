using JALBERIO.Common.Items;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Types.Signals;
using JALBERIO.FX.Applications.Ports;
using Xunit;

namespace Applications.Tests
{
    public class PortsTests
    {
        private static ISignalType Signal(string key)
        {
            return SignalsManager.GetInstance().GetSignal(key);
        }

        [Fact]
        public void AnInputChannelSharedByHardwareObjectsCollectsEachSignalTypeOnce()
        {
            AIPort port = new AIPort("AI1", 1, Signal("AI_0_10V"));

            // Another object on the channel with the same signal type leaves the type fixed.
            port.Update(new AIPort("AI1", 1, Signal("AI_0_10V")));
            Assert.True(port.HasFixedType);

            // A second type opens the compatible list with both; a repeated one is not added again.
            port.Update(new AIPort("AI1", 1, Signal("AI_4_20MA_SQRT")));
            port.Update(new AIPort("AI1", 1, Signal("AI_4_20MA_SQRT")));
            Assert.False(port.HasFixedType);
#pragma warning disable 612
            Assert.Equal(2, port.CompList.Count);
            Assert.Equal(Signal("AI_0_10V").FwID, port.CompList[0].FwID);
            Assert.Equal(Signal("AI_4_20MA_SQRT").FwID, port.CompList[1].FwID);
#pragma warning restore 612
        }
    }
}
