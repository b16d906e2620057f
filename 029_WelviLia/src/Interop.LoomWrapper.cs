/*
 * Receives the callbacks declared by the __BelraVexObjectsServer interface and hands each one to a
 * delegate kept in a public field. Each interface method checks its own field. When a delegate is
 * present, it calls it with the same arguments in the same order. When the field is null, the call
 * returns at once and nothing happens. Handlers are wired by assigning these fields after
 * construction, so no handler runs until its field is set. Parameters passed by ref flow back
 * through the delegate, so a handler can hand values back to whoever invoked the method.
 */
namespace WelviLia
{
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// With ClassInterfaceType.None no class interface is generated for COM, so COM callers reach
    /// an instance only through the interfaces it implements, here __BelraVexObjectsServer.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class __BelraVexObjectsServer_SinkHelper : __BelraVexObjectsServer
    {
        /// <summary>
        /// Internal, so only code in this assembly can create instances. The constructor sets every
        /// delegate field to null and the cookie to 0. These match the defaults the runtime already
        /// gives fields, so the assignments make the starting state explicit rather than change it.
        /// </summary>
        internal __BelraVexObjectsServer_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_ScanErrorOnDeviceDelegate = null;
            this.m_EndAsyncDownloadDelegate = null;
            this.m_EndAsynchronousWriteFileDelegate = null;
            this.m_EndAsynchronousReadFileDelegate = null;
            this.m_ConvertDatabaseDelegate = null;
            this.m_DownloadDetailsExDelegate = null;
            this.m_DownloadDetailsDelegate = null;
            this.m_ScanIdleDelegate = null;
            this.m_ScanAddingDeviceDelegate = null;
            this.m_ScanSelectingDevicesDelegate = null;
            this.m_ScanDeviceIgnoreDelegate = null;
            this.m_FileTransferWindowErrorsExDelegate = null;
            this.m_FileTransferWindowErrorsDelegate = null;
            this.m_FileTransferAdvancementExDelegate = null;
            this.m_FileTransferAdvancementDelegate = null;
            this.m_ChangeNeuronIdDelegate = null;
            this.m_ReceiveMessageDelegate = null;
            this.m_FetchValueDelegate = null;
            this.m_DSItemDelegate = null;
            this.m_DSNvValueDelegate = null;
            this.m_DSDeviceValueDelegate = null;
            this.m_ChangeAttachmentDelegate = null;
            this.m_AdvancementExDelegate = null;
            this.m_AdvancementDelegate = null;
            this.m_ServicePinDelegate = null;
            this.m_DeviceChangePlaceDelegate = null;
            this.m_MacroErrorDelegate = null;
            this.m_MacroTraceDelegate = null;
            this.m_ConnectionObjectsDelegate = null;
            this.m_ChangeNvTypeOfConnectionDelegate = null;
            this.m_ChangeNameDelegate = null;
            this.m_IdleDelegate = null;
            this.m_deviceStateDelegate = null;
            this.m_RemoveDiscoveredDeviceDelegate = null;
            this.m_RemovedObjectDelegate = null;
            this.m_AddDiscoveredDeviceExDelegate = null;
            this.m_AddDiscoveredDeviceDelegate = null;
            this.m_AddObjectDelegate = null;
        }
        
        /// <summary>
        /// There is one public delegate field per callback, and each is read only by the method of
        /// matching name. Because they are plain fields, assigning one replaces any earlier
        /// handler. Using += instead combines handlers into a multicast delegate, which the
        /// forwarding method invokes in order.
        /// </summary>
        public __BelraVexObjectsServer_ScanErrorOnDeviceEventHandler m_ScanErrorOnDeviceDelegate;
        
        public __BelraVexObjectsServer_EndAsyncDownloadEventHandler m_EndAsyncDownloadDelegate;
        
        public __BelraVexObjectsServer_EndAsynchronousWriteFileEventHandler m_EndAsynchronousWriteFileDelegate;
        
        public __BelraVexObjectsServer_EndAsynchronousReadFileEventHandler m_EndAsynchronousReadFileDelegate;
        
        public __BelraVexObjectsServer_ConvertDatabaseEventHandler m_ConvertDatabaseDelegate;
        
        public __BelraVexObjectsServer_DownloadDetailsExEventHandler m_DownloadDetailsExDelegate;
        
        public __BelraVexObjectsServer_DownloadDetailsEventHandler m_DownloadDetailsDelegate;
        
        public __BelraVexObjectsServer_ScanIdleEventHandler m_ScanIdleDelegate;
        
        public __BelraVexObjectsServer_ScanAddingDeviceEventHandler m_ScanAddingDeviceDelegate;
        
        public __BelraVexObjectsServer_ScanSelectingDevicesEventHandler m_ScanSelectingDevicesDelegate;
        
        public __BelraVexObjectsServer_ScanDeviceIgnoreEventHandler m_ScanDeviceIgnoreDelegate;
        
        public __BelraVexObjectsServer_FileTransferWindowErrorsExEventHandler m_FileTransferWindowErrorsExDelegate;
        
        public __BelraVexObjectsServer_FileTransferWindowErrorsEventHandler m_FileTransferWindowErrorsDelegate;
        
        public __BelraVexObjectsServer_FileTransferAdvancementExEventHandler m_FileTransferAdvancementExDelegate;
        
        public __BelraVexObjectsServer_FileTransferAdvancementEventHandler m_FileTransferAdvancementDelegate;
        
        public __BelraVexObjectsServer_ChangeNeuronIdEventHandler m_ChangeNeuronIdDelegate;
        
        public __BelraVexObjectsServer_ReceiveMessageEventHandler m_ReceiveMessageDelegate;
        
        public __BelraVexObjectsServer_FetchValueEventHandler m_FetchValueDelegate;
        
        public __BelraVexObjectsServer_DSItemEventHandler m_DSItemDelegate;
        
        public __BelraVexObjectsServer_DSNvValueEventHandler m_DSNvValueDelegate;
        
        public __BelraVexObjectsServer_DSDeviceValueEventHandler m_DSDeviceValueDelegate;
        
        public __BelraVexObjectsServer_ChangeAttachmentEventHandler m_ChangeAttachmentDelegate;
        
        public __BelraVexObjectsServer_AdvancementExEventHandler m_AdvancementExDelegate;
        
        public __BelraVexObjectsServer_AdvancementEventHandler m_AdvancementDelegate;
        
        public __BelraVexObjectsServer_ServicePinEventHandler m_ServicePinDelegate;
        
        public __BelraVexObjectsServer_DeviceChangePlaceEventHandler m_DeviceChangePlaceDelegate;
        
        public __BelraVexObjectsServer_MacroErrorEventHandler m_MacroErrorDelegate;
        
        public __BelraVexObjectsServer_MacroTraceEventHandler m_MacroTraceDelegate;
        
        public __BelraVexObjectsServer_ConnectionObjectsEventHandler m_ConnectionObjectsDelegate;
        
        public __BelraVexObjectsServer_ChangeNvTypeOfConnectionEventHandler m_ChangeNvTypeOfConnectionDelegate;
        
        public __BelraVexObjectsServer_ChangeNameEventHandler m_ChangeNameDelegate;
        
        public __BelraVexObjectsServer_IdleEventHandler m_IdleDelegate;
        
        public __BelraVexObjectsServer_deviceStateEventHandler m_deviceStateDelegate;
        
        public __BelraVexObjectsServer_RemoveDiscoveredDeviceEventHandler m_RemoveDiscoveredDeviceDelegate;
        
        public __BelraVexObjectsServer_RemovedObjectEventHandler m_RemovedObjectDelegate;
        
        public __BelraVexObjectsServer_AddDiscoveredDeviceExEventHandler m_AddDiscoveredDeviceExDelegate;
        
        public __BelraVexObjectsServer_AddDiscoveredDeviceEventHandler m_AddDiscoveredDeviceDelegate;
        
        public __BelraVexObjectsServer_AddObjectEventHandler m_AddObjectDelegate;
        
        /// <summary>
        /// Public integer set to 0 by the constructor. None of the forwarding methods below read or
        /// change it.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Forwards to m_ScanErrorOnDeviceDelegate. bRetValue is passed by ref, so a handler can
        /// overwrite it and the caller sees the new value. With no handler assigned, bRetValue
        /// keeps exactly what the caller passed: a caller passing false still reads false
        /// afterwards.
        /// </summary>
        public void ScanErrorOnDevice(int lIdentification, string sKey, string sValue1, string sValue2, ref bool bRetValue)
        {
            if ((this.m_ScanErrorOnDeviceDelegate != null))
            {
                // With a multicast delegate, each handler receives the bRetValue left by the
                // previous one, and only the last write reaches the caller.
                this.m_ScanErrorOnDeviceDelegate(lIdentification, sKey, sValue1, sValue2, ref bRetValue);
            }
            else
            {
                // Returning here leaves every argument untouched, so the callback is dropped
                // without raising an error.
                return;
            }
        }
        
        /// <summary>
        /// Forwards identification, lParam and an eBelraVexResultAsyncDownload code. All are by
        /// value, so nothing is returned to the caller.
        /// </summary>
        public void EndAsyncDownload(int lIdentification, int lParam, eBelraVexResultAsyncDownload nErrorCode)
        {
            if ((this.m_EndAsyncDownloadDelegate != null))
            {
                this.m_EndAsyncDownloadDelegate(lIdentification, lParam, nErrorCode);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Same forward-or-ignore pattern for the write completion. All five arguments are by
        /// value, so a handler cannot report anything back through this call.
        /// </summary>
        public void EndAsynchronousWriteFile(int lIdentification, int lParam, eBelraVexResultAsyncOperation nErrorCode, int lTransactionId, bool bSuccess)
        {
            if ((this.m_EndAsynchronousWriteFileDelegate != null))
            {
                this.m_EndAsynchronousWriteFileDelegate(lIdentification, lParam, nErrorCode, lTransactionId, bSuccess);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// vBuffer is forwarded as an object and left unexamined, so a handler must cast it to the
        /// type it expects. Neither nErrorCode nor bSuccess is checked before forwarding.
        /// </summary>
        public void EndAsynchronousReadFile(int lIdentification, int lParam, eBelraVexResultAsyncOperation nErrorCode, int lTransactionId, bool bSuccess, object vBuffer)
        {
            if ((this.m_EndAsynchronousReadFileDelegate != null))
            {
                this.m_EndAsynchronousReadFileDelegate(lIdentification, lParam, nErrorCode, lTransactionId, bSuccess, vBuffer);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// lTotal has type bool here and is passed to the handler as is.
        /// </summary>
        public void ConvertDatabase(int lIdentification, bool lTotal)
        {
            if ((this.m_ConvertDatabaseDelegate != null))
            {
                this.m_ConvertDatabaseDelegate(lIdentification, lTotal);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// DownloadDetailsEx and DownloadDetails each go only to their own field, and the Ex form
        /// adds lParam1. A handler assigned to one does not receive calls made to the other.
        /// </summary>
        public void DownloadDetailsEx(int lIdentification, int lParam1, string sParam2)
        {
            if ((this.m_DownloadDetailsExDelegate != null))
            {
                this.m_DownloadDetailsExDelegate(lIdentification, lParam1, sParam2);
            }
            else
            {
                return;
            }
        }
        
        public void DownloadDetails(int lIdentification, string sParam2)
        {
            if ((this.m_DownloadDetailsDelegate != null))
            {
                this.m_DownloadDetailsDelegate(lIdentification, sParam2);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// bRetValue is by ref. With no handler, the caller's value comes back unchanged, so
        /// whatever the caller passes in acts as the answer when nobody is subscribed.
        /// </summary>
        public void ScanIdle(int lIdentification, ref bool bRetValue)
        {
            if ((this.m_ScanIdleDelegate != null))
            {
                this.m_ScanIdleDelegate(lIdentification, ref bRetValue);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Forwards sKey and sValue by value; nothing flows back to the caller.
        /// </summary>
        public void ScanAddingDevice(int lIdentification, string sKey, string sValue)
        {
            if ((this.m_ScanAddingDeviceDelegate != null))
            {
                this.m_ScanAddingDeviceDelegate(lIdentification, sKey, sValue);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// There are two by-ref outputs: vRetValue, an object reference the handler may replace,
        /// and bRetValue. vKeys and vValues arrive as object and are forwarded without inspection.
        /// With no handler, vRetValue stays whatever reference the caller supplied, including null.
        /// </summary>
        public void ScanSelectingDevices(int lIdentification, object vKeys, object vValues, ref object vRetValue, ref bool bRetValue)
        {
            if ((this.m_ScanSelectingDevicesDelegate != null))
            {
                this.m_ScanSelectingDevicesDelegate(lIdentification, vKeys, vValues, ref vRetValue, ref bRetValue);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// nErrorCode here is a plain int, unlike the enum-typed codes of the asynchronous
        /// completion callbacks above.
        /// </summary>
        public void ScanDeviceIgnore(int lIdentification, string sKey, string sValue, int nErrorCode)
        {
            if ((this.m_ScanDeviceIgnoreDelegate != null))
            {
                this.m_ScanDeviceIgnoreDelegate(lIdentification, sKey, sValue, nErrorCode);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// bOk is declared as int, not bool, and is forwarded as received without conversion.
        /// </summary>
        public void FileTransferWindowErrorsEx(int lIdentification, int uWindow, int bOk)
        {
            if ((this.m_FileTransferWindowErrorsExDelegate != null))
            {
                this.m_FileTransferWindowErrorsExDelegate(lIdentification, uWindow, bOk);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// This variant has no bOk and is routed only to m_FileTransferWindowErrorsDelegate, never
        /// to the Ex field.
        /// </summary>
        public void FileTransferWindowErrors(int lIdentification, int uWindow)
        {
            if ((this.m_FileTransferWindowErrorsDelegate != null))
            {
                this.m_FileTransferWindowErrorsDelegate(lIdentification, uWindow);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// bCancel is by ref, so the caller reads back whatever the last handler wrote, or its own
        /// value when none is set. For example, if the caller passes false and a handler sets true,
        /// the caller sees true after the call.
        /// </summary>
        public void FileTransferAdvancementEx(int lIdentification, int lTotal, int nOperation, int nProgress, ref bool bCancel)
        {
            if ((this.m_FileTransferAdvancementExDelegate != null))
            {
                this.m_FileTransferAdvancementExDelegate(lIdentification, lTotal, nOperation, nProgress, ref bCancel);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Same as the Ex form minus nOperation. The two progress callbacks use separate fields, so
        /// subscribing to one does not observe the other.
        /// </summary>
        public void FileTransferAdvancement(int lIdentification, int lTotal, int nProgress, ref bool bCancel)
        {
            if ((this.m_FileTransferAdvancementDelegate != null))
            {
                this.m_FileTransferAdvancementDelegate(lIdentification, lTotal, nProgress, ref bCancel);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Forwards four values, including sPlaceInfo as a string; no value is returned.
        /// </summary>
        public void ChangeNeuronId(int lIdentification, int lParam, int lNeuronId, string sPlaceInfo)
        {
            if ((this.m_ChangeNeuronIdDelegate != null))
            {
                this.m_ChangeNeuronIdDelegate(lIdentification, lParam, lNeuronId, sPlaceInfo);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Seven arguments, including vBuffer as object and bLostMessage as bool, pass straight to
        /// the handler with no checks in this method.
        /// </summary>
        public void ReceiveMessage(int lIdentification, int lSource, int lDestination, int lService, int lCode, object vBuffer, bool bLostMessage)
        {
            if ((this.m_ReceiveMessageDelegate != null))
            {
                this.m_ReceiveMessageDelegate(lIdentification, lSource, lDestination, lService, lCode, vBuffer, bLostMessage);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// vValue is an object whose contents are not examined here. It is forwarded together with
        /// bSuccess, lObject and lNv.
        /// </summary>
        public void FetchValue(int lIdentification, int lObject, int lNv, object vValue, bool bSuccess)
        {
            if ((this.m_FetchValueDelegate != null))
            {
                this.m_FetchValueDelegate(lIdentification, lObject, lNv, vValue, bSuccess);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// This is the widest callback in the class. Eight arguments are forwarded in declaration
        /// order, with RowPosition between lRow and lCode, and nothing comes back.
        /// </summary>
        public void DSItem(int lIdentification, int lDevice, int lRow, int RowPosition, int lCode, string sDescription, object vValue, bool bAlarm)
        {
            if ((this.m_DSItemDelegate != null))
            {
                this.m_DSItemDelegate(lIdentification, lDevice, lRow, RowPosition, lCode, sDescription, vValue, bAlarm);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// vValue is by ref, so the handler can supply or replace the value the caller reads after
        /// the call. The by-ref argument sits before lNvIndex, and the delegate call keeps that
        /// order.
        /// </summary>
        public void DSNvValue(int lIdentification, int lDevice, int lRow, ref object vValue, int lNvIndex)
        {
            if ((this.m_DSNvValueDelegate != null))
            {
                this.m_DSNvValueDelegate(lIdentification, lDevice, lRow, ref vValue, lNvIndex);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Same by-ref vValue pattern as DSNvValue without the index. With no handler, vValue keeps
        /// its incoming reference.
        /// </summary>
        public void DSDeviceValue(int lIdentification, int lDevice, int lRow, ref object vValue)
        {
            if ((this.m_DSDeviceValueDelegate != null))
            {
                this.m_DSDeviceValueDelegate(lIdentification, lDevice, lRow, ref vValue);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Forwards only the identification and lDevice.
        /// </summary>
        public void ChangeAttachment(int lIdentification, int lDevice)
        {
            if ((this.m_ChangeAttachmentDelegate != null))
            {
                this.m_ChangeAttachmentDelegate(lIdentification, lDevice);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Carries lTxFailed, lTotalFailed and uProgressBarWidth in addition to the Advancement
        /// arguments. All are by value.
        /// </summary>
        public void AdvancementEx(int lIdentification, int lUploaded, int lTxFailed, int lTotal, int lTotalFailed, int uProgressBarWidth)
        {
            if ((this.m_AdvancementExDelegate != null))
            {
                this.m_AdvancementExDelegate(lIdentification, lUploaded, lTxFailed, lTotal, lTotalFailed, uProgressBarWidth);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Routed only to m_AdvancementDelegate, so a handler attached to m_AdvancementExDelegate
        /// is not called for it.
        /// </summary>
        public void Advancement(int lIdentification, int lUploaded, int lTxFailed, int lTotal)
        {
            if ((this.m_AdvancementDelegate != null))
            {
                this.m_AdvancementDelegate(lIdentification, lUploaded, lTxFailed, lTotal);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Forwards two strings unchanged; there is no by-ref parameter to reply through.
        /// </summary>
        public void ServicePin(int lIdentification, string sTitle, string sMessage)
        {
            if ((this.m_ServicePinDelegate != null))
            {
                this.m_ServicePinDelegate(lIdentification, sTitle, sMessage);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Forwards lDomain, lSubnet and lNode together with lParam, all by value.
        /// </summary>
        public void DeviceChangePlace(int lIdentification, int lParam, int lDomain, int lSubnet, int lNode)
        {
            if ((this.m_DeviceChangePlaceDelegate != null))
            {
                this.m_DeviceChangePlaceDelegate(lIdentification, lParam, lDomain, lSubnet, lNode);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// lStopIt is a by-ref int, so a handler's write reaches the caller. With no handler it
        /// keeps the caller's value; for example, 0 passed in is still 0 afterwards.
        /// </summary>
        public void MacroError(int lIdentification, ref int lStopIt)
        {
            if ((this.m_MacroErrorDelegate != null))
            {
                this.m_MacroErrorDelegate(lIdentification, ref lStopIt);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// bBreak is passed by value, so a handler cannot change it through this call.
        /// </summary>
        public void MacroTrace(int lIdentification, string sString, bool bBreak)
        {
            if ((this.m_MacroTraceDelegate != null))
            {
                this.m_MacroTraceDelegate(lIdentification, sString, bBreak);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Only lInputObject is typed int. The next four parameters, including bCreate, are object
        /// and are forwarded without conversion, so handlers must unbox them themselves.
        /// </summary>
        public void ConnectionObjects(int lIdentification, int lInputObject, object lInputObjectNv, object lOutputObject, object lOutputObjectNv, object bCreate)
        {
            if ((this.m_ConnectionObjectsDelegate != null))
            {
                this.m_ConnectionObjectsDelegate(lIdentification, lInputObject, lInputObjectNv, lOutputObject, lOutputObjectNv, bCreate);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Both object parameters pass through untouched.
        /// </summary>
        public void ChangeNvTypeOfConnection(int lIdentification, object lInputObject, object lOutputObject)
        {
            if ((this.m_ChangeNvTypeOfConnectionDelegate != null))
            {
                this.m_ChangeNvTypeOfConnectionDelegate(lIdentification, lInputObject, lOutputObject);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// lCode and sName go to the handler together with lObject; nothing is returned.
        /// </summary>
        public void ChangeName(int lIdentification, int lObject, int lCode, string sName)
        {
            if ((this.m_ChangeNameDelegate != null))
            {
                this.m_ChangeNameDelegate(lIdentification, lObject, lCode, sName);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// nIdle is an eBelraVexIdle value, forwarded without checking which member it holds.
        /// </summary>
        public void Idle(int lIdentification, eBelraVexIdle nIdle)
        {
            if ((this.m_IdleDelegate != null))
            {
                this.m_IdleDelegate(lIdentification, nIdle);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// The last parameter has the same name as its enum type, eBelraVexCurrentState. Inside
        /// this method that name refers to the parameter.
        /// </summary>
        public void deviceState(int lIdentification, int lDevice, int lParameter, bool bChanged, eBelraVexCurrentState eBelraVexCurrentState)
        {
            if ((this.m_deviceStateDelegate != null))
            {
                this.m_deviceStateDelegate(lIdentification, lDevice, lParameter, bChanged, eBelraVexCurrentState);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Same three-int shape as AddDiscoveredDevice but routed to its own field, so add and
        /// remove notifications reach different handlers.
        /// </summary>
        public void RemoveDiscoveredDevice(int lIdentification, int lNetwork, int lNode)
        {
            if ((this.m_RemoveDiscoveredDeviceDelegate != null))
            {
                this.m_RemoveDiscoveredDeviceDelegate(lIdentification, lNetwork, lNode);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// lReason is forwarded as a plain int, without interpretation.
        /// </summary>
        public void RemovedObject(int lIdentification, int lObject, int lReason)
        {
            if ((this.m_RemovedObjectDelegate != null))
            {
                this.m_RemovedObjectDelegate(lIdentification, lObject, lReason);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Carries lFirstNode, lCount and two strings instead of the lNetwork and lNode used by
        /// AddDiscoveredDevice. It is routed only to m_AddDiscoveredDeviceExDelegate.
        /// </summary>
        public void AddDiscoveredDeviceEx(int lIdentification, int lFirstNode, int lCount, string sProgram, string sDeviceClass)
        {
            if ((this.m_AddDiscoveredDeviceExDelegate != null))
            {
                this.m_AddDiscoveredDeviceExDelegate(lIdentification, lFirstNode, lCount, sProgram, sDeviceClass);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Counterpart of RemoveDiscoveredDevice, taking the same three ints.
        /// </summary>
        public void AddDiscoveredDevice(int lIdentification, int lNetwork, int lNode)
        {
            if ((this.m_AddDiscoveredDeviceDelegate != null))
            {
                this.m_AddDiscoveredDeviceDelegate(lIdentification, lNetwork, lNode);
            }
            else
            {
                return;
            }
        }
        
        /// <summary>
        /// Last forwarder: lInsertAt passes through unchanged, like every other by-value argument
        /// in this class.
        /// </summary>
        public void AddObject(int lIdentification, int lObject, int lInsertAt)
        {
            if ((this.m_AddObjectDelegate != null))
            {
                this.m_AddObjectDelegate(lIdentification, lObject, lInsertAt);
            }
            else
            {
                return;
            }
        }
    }
}
