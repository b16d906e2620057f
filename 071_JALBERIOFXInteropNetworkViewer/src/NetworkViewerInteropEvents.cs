/*
 * Dispatch-only event interface the COM host implements to receive the wrapper's four events. Each
 * event passes a string and an in/out cancel flag.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBERIO.FX.Interop.NetworkViewer
{
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface NetworkViewerInteropEvents
    {
        void DeviceAdded(string strXml/*in*/, ref Boolean bCancel/*inout*/);

        void DeviceChanged(string strXml/*in*/, ref Boolean bCancel/*inout*/);

        void DeviceAddressChanged(string strXml/*in*/, ref Boolean bCancel/*inout*/);

        void DeviceRemoved(string strXml/*in*/, ref Boolean bCancel/*inout*/);
    }
}
