/*
 * Callback signature that carries the sender and a discovered network device.
 */
namespace JALBERIO.Network
{
    public delegate void NetworkDeviceFoundListener(object sender, INetworkDevice device);
}
