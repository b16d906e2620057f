/*
 * A hardware application object with a direction, supported signal type, mapped channel setups,
 * short channel numbers, and setup and channel attribute arrays.
 */
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Objects
{
    public interface IHwObject : IAppObject
    {
        eDirection Direction
        {get;}

        eChannelType SupportedSignal
        { get;}

        IReadOnlyList<IChannelSetup> MappedChannels
        { get; }

        short[] ChannelNumbers
        {get;}

        IAttribute[] SetupAttribute
        {get;}

        IAttribute[] ChannelAttribute
        {get;}
    }
}
