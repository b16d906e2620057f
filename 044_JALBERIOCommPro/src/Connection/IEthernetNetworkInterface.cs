using JALBERIO.Common.Items;

namespace JALBERIO.CommPro.Connection
{
    /// <summary>
    /// Defines the network interface to a ethernet network adapter/card.
    /// </summary>
    public interface IEthernetNetworkInterface : INetworkInterface
    {
        /// <summary>
        /// Gets the IP address.
        /// </summary>
        string IpAddress { get; }

        /// <summary>
        /// Gets the subnet address.
        /// </summary>
        string SubnetAddress { get; }

        /// <summary>
        /// Gets the gateway address.
        /// </summary>
        string GatewayAddress { get; }

        /// <summary>
        /// Gets a value indicating whether the network interface card is enabled for the IP protocol.
        /// </summary>
        bool IpEnable { get; }

        /// <summary>
        /// Gets the network adapter/card status. 
        /// </summary>
        /// <remarks>This status indicates whether the provided adapter/card is connected or not.</remarks>
        NetworkAdapterStatus NetworkAdapterStatus { get; }
    }
}
