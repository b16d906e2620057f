/*
 * Channel type, number and instance count of a used channel.
 */
namespace JALBERIO.Common.Objects
{
    public interface IChannelInfo
    {
        eChannelSetupType ChannelType
        { get; }

        int ChannelNumber
        { get;}

        int NumOfInstances
        { get; }
    }
}
