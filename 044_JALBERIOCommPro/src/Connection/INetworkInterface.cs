namespace JALBERIO.CommPro.Connection
{
    /// <summary>
    /// Defines the interface/properties of a network interface.
    /// </summary>
    public interface INetworkInterface
    {
        /// <summary>
        /// Gets the network interface type.
        /// </summary>
        eNetworkInterfaceType Type { get; }

        /// <summary>
        /// Gets the name of the interface. 
        /// </summary>
        string Name { get; }
    }
}
