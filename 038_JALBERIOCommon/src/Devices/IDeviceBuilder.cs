using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Devices
{
    // Interface for device builders. These builders build use the data included in device repository file, ie. the XM devices
    // (XJMCreatorDevice) and FXDevice.
    public interface IDeviceBuilder
    {
        /// <summary>
        /// Builds a device from its name and firmware version.
        /// </summary>
        IDevice Build(string deviceName, string fwVersion);
    }
}
