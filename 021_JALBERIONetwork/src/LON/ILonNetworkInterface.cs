using System;

using JALBERIO.Common;
using JALBERIO.Common.AsynchEngine;

namespace JALBERIO.Network.LON
{
    /// <summary>
    /// LON interface with service-pin events, scanning, catalogs and profile loading.
    /// </summary>
    public interface ILonNetworkInterface : INetworkInterface, IDisposable
    {
        event ServicePinReceivedListener ServicePinReceived;
        /// <summary>
        /// Performs a scan of the network inspecting for new nodes and updating the list of devices discoveres.
        /// </summary>
        LongOperationResult Scan(string domain, ScanError scanErrorHandler);

        /// <summary>
        /// Stops a scan in progress; the outcome is returned as a result object.
        /// </summary>
        LongOperationAbortResult AbortScan();

        /// <summary>
        /// Adds entries from a catalog add-on file that describes device types.
        /// </summary>
        bool ImportCatalog(string catalogAddOnFileName);

        /// <summary>
        /// Creates a new ILonNetworkDevice by creating a temporary ILonDomain and adding it to
        /// the ILonDomain 0. This temporary domain will be used to communicate with the node.
        /// Used ED is 0 and TXMode is ONLY_UNACKED. If the node replies to the discovery bit
        /// it is added to the list of devices discovered.
        /// Returns true iff there is a response.
        /// </summary>
        /// <param name="neuronID">UniqueID that represents the node to be added</param>
        /// <returns></returns>
        bool addDeviceByNeuronID(string neuronID);

        string CatalogPath
        {
            get;
            set;
        }

        ILonProfile getProfile(ILonNetworkDevice dev, bool bulkMode);
    }
}
