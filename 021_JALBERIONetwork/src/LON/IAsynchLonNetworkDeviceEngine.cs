using JALBERIO.Common.AsynchEngine;
using JALBERIO.Common;

namespace JALBERIO.Network.LON
{
    /// <summary>
    /// Every call returns a request ID at once and reports the outcome through the callback.
    /// </summary>
    public interface IAsynchLonNetworkDeviceEngine
    {
        /// <summary>
        /// queries the status of a specified Lon Node
        /// </summary>
        /// <param name="result">the callback to execute at the end of the operation</param>
        /// <returns>the ID of the request</returns>
        long asynchGetNodeStatus(AsynchRequestEvent result);

        /// <summary>
        /// asynchronously queries the information of a specified Lon Node
        /// </summary>
        /// <param name="result">the callback to execute at the end of the operation</param>
        /// <returns>the ID of the request</returns>
        long asynchGetNodeInfo(AsynchRequestEvent result);

        /// <summary>
        /// asynchronously queries the application name of a specified Lon Node
        /// </summary>
        /// <param name="result">the callback to execute at the end of the operation</param>
        /// <returns>the ID of the request</returns>
        long asynchGetApplicationName(AsynchRequestEvent result);

        /// <summary>
        /// asynchronously queries the logical address of a specified Lon Node
        /// </summary>
        /// <param name="result">the callback to execute at the end of the operation</param>
        /// <returns>the ID of the request</returns>
        long asynchGetLogicalAddress(AsynchRequestEvent result);

        /// <summary>
        /// asynchronously queries the profile of a specified Lon Node
        /// </summary>
        /// <param name="result">the callback to execute at the end of the operation</param>
        /// <returns>the ID of the request</returns>
        long asynchGetProfile(AsynchRequestEvent result, bool bulkMode);

        /// <summary>
        /// Sends a no-op as far as the chosen depth, from the interface queue out to the device,
        /// which tests each part of the path.
        /// </summary>
        long asynchNOP(AsynchRequestEvent result, NOPDeepth deepth); // deepth : 0 (only netIF queque) , 1 (only Neuron) , 2 (only network) , 3 ( only device :whole path)
    }
}
