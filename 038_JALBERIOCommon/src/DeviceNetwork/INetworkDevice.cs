using JALBERIO.Common.Application;

namespace JALBERIO.Common.DeviceNetwork
{
    /// <summary>
    /// Network device
    /// </summary>
    public enum eNetworkDeviceType
    {
        /// <summary>
        /// Unknown is the first member, so it is the default value.
        /// </summary>
        Unknown,
        FXDevice,
        Gateway,
        XtXp,
        RemoteDisplay,
        RoomSensor,
        IOM,

        // Members the callers use under these names.
        PrimitiveController = 7,
        LocalIO = 8,
        RemoteTerminal = 9,
        VlcLogic = 14,
    }

    /// <summary>
    /// Base interface for all types of network device objects. It represents an item in the device
    /// network structure:
    /// </summary>
    public interface INetworkDevice
    {
        string Name { get; }
        string Key { get; }
        string ReferenceKey { get; }

        /// <summary>
        /// Address is a byte, so valid values lie between 0 and 255; MinAddress and MaxAddress
        /// narrow that range per device.
        /// </summary>
        byte Address { get; set; }

        eNetworkDeviceType DeviceType { get; }
        INetworkDevice Parent { get; }

        /// <summary>
        /// When true, the address is not meant to be reassigned.
        /// </summary>
        bool HasFixedAddress { get; }

        void Bind(IApplication oApplication);

        byte MinAddress { get; }
        byte MaxAddress { get; }

        /// <summary>
        /// The bound object, so the network device is based on that object.
        /// Some network devices such as LAN (the root network device in our device network structure), internal bus or external bus devices are based on a
        /// FX device object, Boiler devices are base on a gateway device object. Some don't have a bound object.
        /// </summary>
        object BoundObject { get; }

        /// <summary>
        /// Validity is checked against the parent FX device, since addresses are unique only on its
        /// local bus.
        /// </summary>
        bool HasValidAddress(INetworkFXDevice oParentFxDevice);
    }
}
