// Stand-in for the LOOM object server interop (WelviLia): the enumerations its callers use.
namespace WelviLia
{
    public enum eBelraVexDrvErr { kBelraVexDrvErrNone = 0, kBelraVexDrvErrTimeout = 1, kBelraVexDrvErrNoDevice = 2 }
    public enum eBelraVexLontalkService { kBelraVexLontalkServiceAcked = 0, kBelraVexLontalkServiceUnacked = 2, kBelraVexLontalkServiceRequest = 3 }
    public enum eBelraVexResultAsyncOperation { kBelraVexResultAsyncOperationSuccess = 0, kBelraVexResultAsyncOperationReadError = 1, kBelraVexResultAsyncOperationWriteError = 2 }
    public enum eBelraVexResultAsyncDownload { kBelraVexResultAsyncDownloadSuccess = 0, kBelraVexResultAsyncDownloadError = 1 }
    public enum eBelraVexNvDirection
    {
        eNVdirIn = 0, eNVdirOut = 1,
        kBelraVexNvIn_ = eNVdirIn, EnumBelraVexNvDirection_Input = eNVdirIn
    }
    public enum eBelraVexFileRandomAccess { kBelraVexFileRandomAccessReadOnly = 0, kBelraVexFileRandomAccessReadAndWrite = 1 }
    public enum eBelraVexClasses { eNetworkVariable = 6, eConfiguration = 9, eDevice = 3 }
    public enum eBelraVexTypeApplication { nwbtaDebugger = 0 }
    public enum eBelraVexEvents { nwbevDevicesFullyRestored = 0, nwbevServicePin = 1, nwbevDiscovery = 2 }
    public enum eBelraVexAttachment { nwbattSimpleNetwork = 0 }
}
