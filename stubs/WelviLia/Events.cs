// Stand-in for the LOOM object server interop (WelviLia): the server's event delegates and event interface.
namespace WelviLia
{
    public delegate void __BelraVexObjectsServer_ServicePinEventHandler(int projectId, string neuronId, string programId);
    public delegate void __BelraVexObjectsServer_AddDiscoveredDeviceExEventHandler(int projectId, int classId, int objectId, string neuronId, string programId);
    public delegate void __BelraVexObjectsServer_ScanErrorOnDeviceEventHandler(int projectId, string neuronId, string programId, string errorString, ref bool cancel);
    public delegate void __BelraVexObjectsServer_AdvancementExEventHandler(int projectId, int classId, int objectId, int typeAdvancement, int phaseAdvancement, int value);
    public delegate void __BelraVexObjectsServer_FileTransferAdvancementExEventHandler(int projectId, int deviceId, int phaseAdvancement, int value, ref bool cancel);
    public delegate void __BelraVexObjectsServer_EndAsyncDownloadEventHandler(int projectId, int deviceId, eBelraVexResultAsyncDownload result);
    public delegate void __BelraVexObjectsServer_EndAsynchronousReadFileEventHandler(int projectId, int deviceId, eBelraVexResultAsyncOperation result, int lengthRead, bool toData, object data);
    public delegate void __BelraVexObjectsServer_EndAsynchronousWriteFileEventHandler(int projectId, int deviceId, eBelraVexResultAsyncOperation result, int lengthWritten, bool fromData);

    public interface __BelraVexObjectsServer_Event
    {
        event __BelraVexObjectsServer_ServicePinEventHandler ServicePin;
        event __BelraVexObjectsServer_AddDiscoveredDeviceExEventHandler AddDiscoveredDeviceEx;
        event __BelraVexObjectsServer_ScanErrorOnDeviceEventHandler ScanErrorOnDevice;
        event __BelraVexObjectsServer_AdvancementExEventHandler AdvancementEx;
        event __BelraVexObjectsServer_FileTransferAdvancementExEventHandler FileTransferAdvancementEx;
        event __BelraVexObjectsServer_EndAsyncDownloadEventHandler EndAsyncDownload;
        event __BelraVexObjectsServer_EndAsynchronousReadFileEventHandler EndAsynchronousReadFile;
        event __BelraVexObjectsServer_EndAsynchronousWriteFileEventHandler EndAsynchronousWriteFile;
    }
}
