/*
 * A device on a local bus with a settable name, key and integer address.
 */
namespace JALBERIO.Common.Devices
{
    public interface ILocalBusDevice
    {
        string Name { get; set; }
        string Key { get; set;}
        int Address { get; set;}
    }
}
