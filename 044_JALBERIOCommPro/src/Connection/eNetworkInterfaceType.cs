namespace JALBERIO.CommPro.Connection
{
    /// <summary>
    /// Defines the type of communication network providers.
    /// </summary>
    public enum eNetworkInterfaceType
    {
        /// <summary>
        /// Serial port.
        /// </summary>
        eSerial,
        /// <summary>
        /// Modem port.
        /// </summary>
        eModem,
        /// <summary>
        /// Ethernet card.
        /// </summary>
        eEthernet
    }
}
