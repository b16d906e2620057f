/*
 * Joins synchronous and asynchronous LON device operations with the base device and adds an
 * asynchronous value provider.
 */
using JALBERIO.Common;

namespace JALBERIO.Network.LON
{
    public interface ILonNetworkDeviceEngine : 
        ISynchLonNetworkDeviceEngine, 
        INetworkDevice, 
        IAsynchLonNetworkDeviceEngine
    {
        IAsynchValueProvider asynchDataProvider
        {
            get;
        }
    }
}
