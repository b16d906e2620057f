/*
 * Listener signature for service pin events, taking the sender and ServicePinEventArgs.
 */
namespace JALBERIO.Network.LON
{
    public delegate void ServicePinReceivedListener(object sender, ServicePinEventArgs args);
}
