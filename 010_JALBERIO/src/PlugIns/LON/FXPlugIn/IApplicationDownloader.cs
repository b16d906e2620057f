/*
 * Contract for a long operation that downloads an application file to a device and reports a
 * status, with optional blocking.
 */
using JALBERIO.Common;
using JALBERIO.Network.LON.LoomWrapper;

namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    public interface IApplicationDownloader : ILongOperation
    {
        LoomNetworkDevice networkDevice { set;}
        string applicationFileName { get;set;}
        LonPlugInOperationStatus download();
        bool BlockingDownload { get;set;}
    }
}
