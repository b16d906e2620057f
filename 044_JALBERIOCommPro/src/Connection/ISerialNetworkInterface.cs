using JALBERIO.Common.Items;

namespace JALBERIO.CommPro.Connection
{
    /// <summary>
    /// This adds serial-port details to the basic type and name of a network interface.
    /// </summary>
    public interface ISerialNetworkInterface : INetworkInterface
    {
        /// <summary>
        /// Gets the serial port COM number.
        /// </summary>
        /// <remarks>Valid values are COM1 .. COM256.</remarks>
        string COM { get; }

        /// <summary>
        /// Gets the serial port description.
        /// </summary>
        string Description { get; }

        /// <summary>
        /// Gets a value indicating if the serial port is a modem.
        /// </summary>
        bool IsModem { get; }

        /// <summary>
        /// Gets a value indicating if a null modem condition is enabled for a serial port.
        /// </summary>
        bool IsNullModem { get; }

        /// <summary>
        /// Gets a value indicating if the COM represents a physical SCI port.
        /// </summary>
        bool IsPhysicalSCI { get; }
    }

    /// <summary>
    /// This is an enumeration of the connection status of the network adapter.
    /// </summary>
    public enum NetworkAdapterStatus
    {
        /// <summary>
        /// Indicates the remote port is disconnected. The LocalAddress and LocalPort properties can
        /// be reset without first closing the socket.
        /// </summary>
        Disconnected = 0,

        /// <summary>
        /// Indicates the remote port is in the process of connecting to a remote host.
        /// </summary>
        Connecting = 1,

        /// <summary>
        /// Port is connected to a remote host.
        /// </summary>
        Connected = 2,

        /// <summary>
        /// Indicates the remote port is in the process of disconnecting.
        /// </summary>
        Disconnecting = 3,

        /// <summary>
        /// Indicates the network hardware is not installed. 
        /// </summary>
        HardwareNotPresent = 4,

        /// <summary>
        /// Indicates the network hardware interface has been disabled.
        /// </summary>
        HardwareDisabled = 5,

        /// <summary>
        /// Indicates the network hardware is malfunctioning. 
        /// </summary>
        HardwareMalfunction = 6,

        /// <summary>
        /// Indicates the network hardware interface is not connected to a medium.
        /// </summary>
        MediaDisconnected = 7,

        /// <summary>
        /// eAuthentication is in progress
        /// </summary>
        Authenticating = 8,

        /// <summary>
        /// eAuthentication is complete, connection is imminent.
        /// </summary>
        AuthenticationSucceeded = 9,

        /// <summary>
        /// eAuthentication has failed and connection will NOT be completed.
        /// </summary>
        AuthenticationFailed = 10,

        /// <summary>
        /// Ip is not configured properly.
        /// </summary>
        InvalidAddress = 11,

    }
}
