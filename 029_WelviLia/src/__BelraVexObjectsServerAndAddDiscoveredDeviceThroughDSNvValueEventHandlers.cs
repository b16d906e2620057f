/*
 * Declares the managed view of a dispatch-only COM callback interface through which an outside
 * server reports project, device, scan, file-transfer and data-source events, and several delegate
 * types whose signatures copy some of those callbacks. Each interface member is reached through
 * IDispatch by its DispId, so the numbers, not the declaration order, tie a managed method to the
 * server's member. Strings cross as BSTRs, object parameters marked Struct cross as VARIANTs, and
 * ref parameters carry a value back to the caller once the callee returns. The delegates repeat
 * the parameter attributes of their matching members, so a handler receives arguments marshaled
 * the same way.
 */
namespace WelviLia
{
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport with this Guid means no managed implementation exists here; the interface binds to
    /// the COM type with that identifier, and InterfaceIsIDispatch makes every call late-bound
    /// through IDispatch::Invoke rather than through a vtable slot. The DispIds run from 1 to 38
    /// with each used once, so a new member needs an unused id that the server also defines.
    /// </summary>
    [ComImport()]
    [Guid("2E00F3EC-CA13-43F0-B12A-4B3B952B4221")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface __BelraVexObjectsServer
    {
        /// <summary>
        /// Every member carries these same MethodImpl flags: InternalCall with
        /// MethodCodeType.Runtime says the runtime's interop stubs supply the body, and PreserveSig
        /// keeps the declared void signature as written.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(1)]
        void AddObject([In] int projectId, [In] int classId, [In] int objectId);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(2)]
        void AddDiscoveredDevice([In] int projectId, [In] int classId, [In] int objectId);
        /// <summary>
        /// DispId 0x26 is 38, the highest id here, so this member is dispatched as number 38 even
        /// though it is declared third; it adds two BSTR strings to the three integers of
        /// AddDiscoveredDevice.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x26)]
        void AddDiscoveredDeviceEx([In] int projectId, [In] int classId, [In] int objectId, [In, MarshalAs(UnmanagedType.BStr)] string neuronId, [In, MarshalAs(UnmanagedType.BStr)] string programId);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(3)]
        void RemovedObject([In] int projectId, [In] int classId, [In] int objectId);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(4)]
        void RemoveDiscoveredDevice([In] int projectId, [In] int classId, [In] int objectId);
        /// <summary>
        /// state is the enum eBelraVexCurrentState passed by value, and isHost is a bool, which an
        /// IDispatch call carries as a VARIANT_BOOL.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(5)]
        void deviceState([In] int projectId, [In] int classId, [In] int objectId, [In] bool isHost, [In] eBelraVexCurrentState state);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(6)]
        void Idle([In] int projectId, [In] eBelraVexIdle typeIdle);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(7)]
        void ChangeName([In] int projectId, [In] int classId, [In] int objectId, [In, MarshalAs(UnmanagedType.BStr)] string Name);
        /// <summary>
        /// Both arguments arrive as VARIANTs boxed into object; nothing here fixes what they hold,
        /// so a handler has to test the runtime type before casting.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(8)]
        void ChangeNvTypeOfConnection([In] int projectId, [In, MarshalAs(UnmanagedType.Struct)] object vrNvsId, [In, MarshalAs(UnmanagedType.Struct)] object vrNvsFlag);
        /// <summary>
        /// The four VARIANT arguments come in two groups, present and removed, and all of them are
        /// in-only, so nothing a handler does to them goes back to the server.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(9)]
        void ConnectionObjects([In] int projectId, [In] int objectIdConnection, [In, MarshalAs(UnmanagedType.Struct)] object nvsPresent, [In, MarshalAs(UnmanagedType.Struct)] object devicesPresent, [In, MarshalAs(UnmanagedType.Struct)] object nvsRemoved, [In, MarshalAs(UnmanagedType.Struct)] object devicesRemoved);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(10)]
        void MacroTrace([In] int projectId, [In, MarshalAs(UnmanagedType.BStr)] string trace, [In] bool isError);
        /// <summary>
        /// errContinue is in/out: the callee may overwrite it, and whatever it holds when the call
        /// returns is marshaled back to the server.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(11)]
        void MacroError([In] int projectId, [In, Out] ref int errContinue);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(12)]
        void DeviceChangePlace([In] int projectId, [In] int classId, [In] int objectId, [In] int classIdNewPlace, [In] int objectIdNewPlace);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(13)]
        void ServicePin([In] int projectId, [In, MarshalAs(UnmanagedType.BStr)] string neuronId, [In, MarshalAs(UnmanagedType.BStr)] string programId);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(14)]
        void Advancement([In] int projectId, [In] int typeAdvancement, [In] int phaseAdvancement, [In] int value);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(15)]
        void AdvancementEx([In] int projectId, [In] int classId, [In] int objectId, [In] int typeAdvancement, [In] int phaseAdvancement, [In] int value);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x10)]
        void ChangeAttachment([In] int projectId, [In] int attachment);
        /// <summary>
        /// value is a by-reference VARIANT, so a handler can replace the object it receives and the
        /// replacement travels back; the attributes are listed in a different order than on
        /// DSNvValue, but the set In, Out and Struct is the same.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x11)]
        void DSDeviceValue([In] int projectId, [In] int id, [In] int tag, [In, MarshalAs(UnmanagedType.Struct), Out] ref object value);
        /// <summary>
        /// Same by-reference VARIANT as DSDeviceValue, plus a quality integer passed by value, so
        /// only value can be changed for the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x12)]
        void DSNvValue([In] int projectId, [In] int id, [In] int tag, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object value, [In] int quality);
        /// <summary>
        /// DSobject is marshaled as an IDispatch pointer rather than a VARIANT, so it arrives as a
        /// COM object reference, while Name is a BSTR and the rest are plain integers and a bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x13)]
        void DSItem([In] int projectId, [In] int id, [In] int classId, [In] int idDevice, [In] int tag, [In, MarshalAs(UnmanagedType.BStr)] string Name, [In, MarshalAs(UnmanagedType.IDispatch)] object DSobject, [In] bool added);
        /// <summary>
        /// This DispId is written in decimal: 20 equals 0x14, which fits between 0x13 above and
        /// 0x15 below.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(20)]
        void FetchValue([In] int projectId, [In] int id, [In] int classId, [In, MarshalAs(UnmanagedType.Struct)] object value, [In] bool errFetch);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x15)]
        void ReceiveMessage([In] int projectId, [In] int service, [In] int subnet, [In] int node, [In] int code, [In, MarshalAs(UnmanagedType.Struct)] object data, [In] bool authenticated);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x16)]
        void ChangeNeuronId([In] int projectId, [In] int classId, [In] int objectId, [In, MarshalAs(UnmanagedType.BStr)] string neuronId);
        /// <summary>
        /// cancel is a by-reference bool, so the value the handler leaves in it goes back to the
        /// server when the call returns; the Ex form at 0x18 adds a deviceId ahead of the same
        /// arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x17)]
        void FileTransferAdvancement([In] int projectId, [In] int phaseAdvancement, [In] int value, [In, Out] ref bool cancel);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x18)]
        void FileTransferAdvancementEx([In] int projectId, [In] int deviceId, [In] int phaseAdvancement, [In] int value, [In, Out] ref bool cancel);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x19)]
        void FileTransferWindowErrors([In] int projectId, [In] int windowErrors);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x1a)]
        void FileTransferWindowErrorsEx([In] int projectId, [In] int deviceId, [In] int windowErrors);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x1b)]
        void ScanDeviceIgnore([In] int projectId, [In, MarshalAs(UnmanagedType.BStr)] string neuronId, [In, MarshalAs(UnmanagedType.BStr)] string programId, [In] int reasonIgnore);
        /// <summary>
        /// The two device VARIANTs come in only, while devicesMustBeAdd and cancel are both in/out,
        /// so one call can hand back a changed VARIANT and a flag together.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x1c)]
        void ScanSelectingDevices([In] int projectId, [In, MarshalAs(UnmanagedType.Struct)] object devicesNeuronId, [In, MarshalAs(UnmanagedType.Struct)] object devicesProgramId, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object devicesMustBeAdd, [In, Out] ref bool cancel);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x1d)]
        void ScanAddingDevice([In] int projectId, [In, MarshalAs(UnmanagedType.BStr)] string neuronId, [In, MarshalAs(UnmanagedType.BStr)] string programId);
        /// <summary>
        /// 30 in decimal is 0x1e, continuing the run between 0x1d and 0x1f.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(30)]
        void ScanIdle([In] int projectId, [In, Out] ref bool cancel);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x1f)]
        void DownloadDetails([In] int projectId, [In, MarshalAs(UnmanagedType.BStr)] string currentOperation);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x20)]
        void DownloadDetailsEx([In] int projectId, [In] int deviceId, [In, MarshalAs(UnmanagedType.BStr)] string currentOperation);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x21)]
        void ConvertDatabase([In] int projectId, [In] bool beginConversion);
        /// <summary>
        /// result uses eBelraVexResultAsyncOperation, the same enum EndAsynchronousWriteFile takes,
        /// while EndAsyncDownload takes eBelraVexResultAsyncDownload; data arrives as an in-only
        /// VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x22)]
        void EndAsynchronousReadFile([In] int projectId, [In] int deviceId, [In] eBelraVexResultAsyncOperation result, [In] int lengthRead, [In] bool toData, [In, MarshalAs(UnmanagedType.Struct)] object data);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x23)]
        void EndAsynchronousWriteFile([In] int projectId, [In] int deviceId, [In] eBelraVexResultAsyncOperation result, [In] int lengthWritten, [In] bool fromData);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x24)]
        void EndAsyncDownload([In] int projectId, [In] int deviceId, [In] eBelraVexResultAsyncDownload result);
        /// <summary>
        /// Takes three BSTRs and a by-reference cancel flag; DispId 0x25 is 37, one below the 38 of
        /// AddDiscoveredDeviceEx.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x25)]
        void ScanErrorOnDevice([In] int projectId, [In, MarshalAs(UnmanagedType.BStr)] string neuronId, [In, MarshalAs(UnmanagedType.BStr)] string programId, [In, MarshalAs(UnmanagedType.BStr)] string errorString, [In, Out] ref bool cancel);
    }

    /// <summary>
    /// ComVisible(false) keeps this delegate out of what COM sees; its parameters and marshaling
    /// attributes copy AddDiscoveredDevice, so a method bound to it takes that callback's arguments
    /// unchanged.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public delegate void __BelraVexObjectsServer_AddDiscoveredDeviceEventHandler([In] int projectId, [In] int classId, [In] int objectId);

    /// <summary>
    /// Copies AddDiscoveredDeviceEx, including the two BSTR-marshaled strings after the three
    /// integers.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public delegate void __BelraVexObjectsServer_AddDiscoveredDeviceExEventHandler([In] int projectId, [In] int classId, [In] int objectId, [In, MarshalAs(UnmanagedType.BStr)] string neuronId, [In, MarshalAs(UnmanagedType.BStr)] string programId);

    /// <summary>
    /// Has the same three-integer shape as the AddDiscoveredDevice delegate, yet is a separate
    /// type, so an instance of one cannot be assigned to a variable of the other without wrapping
    /// it.
    /// </summary>
    [ComVisible(false)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public delegate void __BelraVexObjectsServer_AddObjectEventHandler([In] int projectId, [In] int classId, [In] int objectId);

    [ComVisible(false)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public delegate void __BelraVexObjectsServer_AdvancementEventHandler([In] int projectId, [In] int typeAdvancement, [In] int phaseAdvancement, [In] int value);

    /// <summary>
    /// Extends the Advancement delegate by classId and objectId ahead of the typeAdvancement,
    /// phaseAdvancement and value integers, matching the member at DispId 15.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public delegate void __BelraVexObjectsServer_AdvancementExEventHandler([In] int projectId, [In] int classId, [In] int objectId, [In] int typeAdvancement, [In] int phaseAdvancement, [In] int value);

    [ComVisible(false)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public delegate void __BelraVexObjectsServer_ChangeAttachmentEventHandler([In] int projectId, [In] int attachment);

    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public delegate void __BelraVexObjectsServer_ChangeNameEventHandler([In] int projectId, [In] int classId, [In] int objectId, [In, MarshalAs(UnmanagedType.BStr)] string Name);

    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public delegate void __BelraVexObjectsServer_ChangeNeuronIdEventHandler([In] int projectId, [In] int classId, [In] int objectId, [In, MarshalAs(UnmanagedType.BStr)] string neuronId);

    [ComVisible(false)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public delegate void __BelraVexObjectsServer_ChangeNvTypeOfConnectionEventHandler([In] int projectId, [In, MarshalAs(UnmanagedType.Struct)] object vrNvsId, [In, MarshalAs(UnmanagedType.Struct)] object vrNvsFlag);

    /// <summary>
    /// Carries the four VARIANTs as object, each marked Struct exactly as on the interface member.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public delegate void __BelraVexObjectsServer_ConnectionObjectsEventHandler([In] int projectId, [In] int objectIdConnection, [In, MarshalAs(UnmanagedType.Struct)] object nvsPresent, [In, MarshalAs(UnmanagedType.Struct)] object devicesPresent, [In, MarshalAs(UnmanagedType.Struct)] object nvsRemoved, [In, MarshalAs(UnmanagedType.Struct)] object devicesRemoved);

    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public delegate void __BelraVexObjectsServer_ConvertDatabaseEventHandler([In] int projectId, [In] bool beginConversion);

    /// <summary>
    /// value is ref, so an assignment to it inside a handler is visible to whoever invoked the
    /// delegate once it returns.
    /// </summary>
    [ComVisible(false)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public delegate void __BelraVexObjectsServer_DSDeviceValueEventHandler([In] int projectId, [In] int id, [In] int tag, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object value);

    /// <summary>
    /// DSobject keeps MarshalAs IDispatch here as on the interface member, so both declarations
    /// agree on receiving a dispatch pointer.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public delegate void __BelraVexObjectsServer_DSItemEventHandler([In] int projectId, [In] int id, [In] int classId, [In] int idDevice, [In] int tag, [In, MarshalAs(UnmanagedType.BStr)] string Name, [In, MarshalAs(UnmanagedType.IDispatch)] object DSobject, [In] bool added);

    /// <summary>
    /// Same by-reference value as the DSDeviceValue delegate, with quality added by value after it;
    /// only value can be changed for the caller.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public delegate void __BelraVexObjectsServer_DSNvValueEventHandler([In] int projectId, [In] int id, [In] int tag, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object value, [In] int quality);
}
