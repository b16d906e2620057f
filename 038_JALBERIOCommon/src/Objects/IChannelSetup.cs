/*
 * A mapped channel: type, short number, setup value, and the inputs for setup and channel.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Objects
{
    public interface IChannelSetup
    {
        eChannelSetupType ChannelType
        { get; }

        short ChannelNumber
        { get; }

        IValue Setup
        { get;}

        IInput SetupInput
        { get; }

        IInput ChannelInput
        { get; }
    }
}
