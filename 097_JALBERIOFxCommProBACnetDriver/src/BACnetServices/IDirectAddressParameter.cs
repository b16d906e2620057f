/*
 * Address by port, MAC, network, UDP port and IP, used by ReadProperty and WriteProperty
 * overloads.
 */
namespace JALBERIO.FxCommProBACnet.Driver.BACnetServices
{
    public interface IDirectAddressParameter
    {
        int Port { get; set; }
        int Mac { get; set; }
        int Network { get; set; }
        int UDPPort { get; set; }
        string IPAddress { get; set; }
    }
}
