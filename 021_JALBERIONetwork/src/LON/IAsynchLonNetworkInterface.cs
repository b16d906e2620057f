/*
 * Asynchronous LON interface operations: exploring a device, reading its profile, adding a device
 * by neuron ID and scanning a domain, each returning a request ID.
 */
using JALBERIO.Common;
using JALBERIO.Common.AsynchEngine;

namespace JALBERIO.Network.LON
{
    public interface IAsynchLonNetworkInterface
    {
        long asynchExploreDevice(AsynchRequestEvent result, INetworkDevice dev);

        long asynchGetProfile(ILongOperationObserver observer , ILonNetworkDevice dev , bool bulkMode);

        long asynchAddDeviceByNeuronID(AsynchRequestEvent result , string neuronID);

        /// <summary>
        /// Scanning reports progress, completion and errors through three separate callbacks.
        /// </summary>
        long asynchScan(LongOperationProgressUpdate progrListener , AsynchRequestEvent scanComplete , ScanError errorHandler , string domain );

    }
}
