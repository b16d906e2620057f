/*
 * Returns the maximum room sensor instances for a given device.
 */
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Objects
{
    public interface IObjectConfiguration
    {
        int GetRoomSensorMaxInstances(IDevice oDevice);
    }
}
