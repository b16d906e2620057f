/*
 * Settable LON program ID fields: format, long manufacturer, byte array device class, single-byte
 * usage, channel type and model.
 */
namespace JALBERIO.Common.Network.LON
{
    public interface ILONProgramID
    {
        eSPIDFormat Format
        {get; set;}
        long Manufacturer
        {get; set;}
        byte[] DeviceClass
        {get; set;}
        byte Usage
        {get; set;}
        byte ChannelType
        {get; set;}
        byte ModelNumber
        {get; set;}
    }
}
