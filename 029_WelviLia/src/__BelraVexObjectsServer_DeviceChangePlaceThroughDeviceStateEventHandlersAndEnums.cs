/*
 * Declares the callback signatures and the named integer codes for a COM event source. Each
 * delegate gives the parameter list one event hands to its handler, and the enums name the numbers
 * that travel in those parameters and in related calls. Every delegate takes projectId first, so
 * one handler method can serve several projects and tell them apart. Enum-typed parameters arrive
 * as plain integers from the COM side and are not checked against the named members. Handlers
 * whose parameter is a ref can write a value back to the caller before they return.
 */
namespace WelviLia
{
    /// <summary>
    /// ComVisible(false) keeps this delegate out of any type library exported from the assembly,
    /// and TypeLibType 16 is the FHidden value of TypeLibTypeFlags; every delegate below carries
    /// the same pair. The moved object is named by classId and objectId, and its new place by
    /// classIdNewPlace and objectIdNewPlace, all as plain ints.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_DeviceChangePlaceEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int classId, [System.Runtime.InteropServices.InAttribute()] int objectId, [System.Runtime.InteropServices.InAttribute()] int classIdNewPlace, [System.Runtime.InteropServices.InAttribute()] int objectIdNewPlace);
    
    /// <summary>
    /// deviceId ties the completion to one device, so a handler that follows several downloads at
    /// once has to key its pending work on the pair projectId and deviceId, not on projectId alone.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_EndAsyncDownloadEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int deviceId, [System.Runtime.InteropServices.InAttribute()] WelviLia.eBelraVexResultAsyncDownload result);
    
    /// <summary>
    /// data is marshalled with UnmanagedType.Struct, which is the VARIANT marshalling for object,
    /// so the handler receives whatever managed type the variant converts to and should test that
    /// type before casting. lengthRead is a separate int and is not computed from data here.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_EndAsynchronousReadFileEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int deviceId, [System.Runtime.InteropServices.InAttribute()] WelviLia.eBelraVexResultAsyncOperation result, [System.Runtime.InteropServices.InAttribute()] int lengthRead, [System.Runtime.InteropServices.InAttribute()] bool toData, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object data);
    
    /// <summary>
    /// Unlike the read callback, this one carries no payload, only the count in lengthWritten and
    /// the fromData flag. Both callbacks share the eBelraVexResultAsyncOperation result type.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_EndAsynchronousWriteFileEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int deviceId, [System.Runtime.InteropServices.InAttribute()] WelviLia.eBelraVexResultAsyncOperation result, [System.Runtime.InteropServices.InAttribute()] int lengthWritten, [System.Runtime.InteropServices.InAttribute()] bool fromData);
    
    /// <summary>
    /// value comes through the same VARIANT marshalling as the file data, so its runtime type is
    /// decided by the sender. errFetch is handed over beside it, and nothing in this signature ties
    /// the two together.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_FetchValueEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] int classId, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object value, [System.Runtime.InteropServices.InAttribute()] bool errFetch);
    
    /// <summary>
    /// cancel is a ref bool marked both In and Out, so the handler sees the current value and any
    /// value it assigns is marshalled back to the caller when it returns. The Ex form that follows
    /// adds deviceId between projectId and phaseAdvancement.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_FileTransferAdvancementEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int phaseAdvancement, [System.Runtime.InteropServices.InAttribute()] int value, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool cancel);
    
    /// <summary>
    /// Same as the plain advancement callback plus deviceId. A method written for one cannot be
    /// subscribed to the other, because the parameter lists differ in count.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_FileTransferAdvancementExEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int deviceId, [System.Runtime.InteropServices.InAttribute()] int phaseAdvancement, [System.Runtime.InteropServices.InAttribute()] int value, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool cancel);
    
    /// <summary>
    /// windowErrors is a bare int with no enum type, so any value the sender uses arrives
    /// unchanged.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_FileTransferWindowErrorsEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int windowErrors);
    
    /// <summary>
    /// Adds deviceId to the plain window-errors signature, in the same position as the other Ex
    /// delegate.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_FileTransferWindowErrorsExEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int deviceId, [System.Runtime.InteropServices.InAttribute()] int windowErrors);
    
    /// <summary>
    /// typeIdle is typed as eBelraVexIdle, but like every enum parameter here it can hold a number
    /// with no matching member.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_IdleEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] WelviLia.eBelraVexIdle typeIdle);
    
    /// <summary>
    /// errContinue is a plain int, not eBelraVexErrMacroContinue, so assigning a member of that
    /// enum needs an explicit int cast. With In and Out on the ref, the assigned value goes back to
    /// the caller.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_MacroErrorEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int errContinue);
    
    /// <summary>
    /// service, subnet, node and code are separate ints, and the message body in data is a
    /// VARIANT-marshalled object. authenticated is a bool passed beside it; this signature does not
    /// check it.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_ReceiveMessageEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int service, [System.Runtime.InteropServices.InAttribute()] int subnet, [System.Runtime.InteropServices.InAttribute()] int node, [System.Runtime.InteropServices.InAttribute()] int code, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object data, [System.Runtime.InteropServices.InAttribute()] bool authenticated);
    
    /// <summary>
    /// Has the same parameter list as the removed-object delegate below. C# still treats them as
    /// distinct types, so one method can be subscribed to both, but an instance of one cannot be
    /// assigned to the other without wrapping it in a new delegate.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_RemoveDiscoveredDeviceEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int classId, [System.Runtime.InteropServices.InAttribute()] int objectId);
    
    /// <summary>
    /// Takes projectId, classId and objectId, the same three ids that open the device-state
    /// delegate.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_RemovedObjectEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int classId, [System.Runtime.InteropServices.InAttribute()] int objectId);
    
    /// <summary>
    /// The only parameter besides projectId is the ref cancel flag, which the handler can set and
    /// which is marshalled back when it returns.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_ScanIdleEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool cancel);
    
    /// <summary>
    /// state is typed as eBelraVexCurrentState. If the server sends a number with no matching member,
    /// the enum variable still holds it, so a switch over it needs a default case.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)(16))]
    public delegate void __BelraVexObjectsServer_deviceStateEventHandler([System.Runtime.InteropServices.InAttribute()] int projectId, [System.Runtime.InteropServices.InAttribute()] int classId, [System.Runtime.InteropServices.InAttribute()] int objectId, [System.Runtime.InteropServices.InAttribute()] bool isHost, [System.Runtime.InteropServices.InAttribute()] WelviLia.eBelraVexCurrentState state);
    
    /// <summary>
    /// The values 1 and 2 occupy separate bits, so OR-ing them gives 3, which has no named member.
    /// Because the enum has no Flags attribute, ToString on 3 returns "3" rather than a combined
    /// name.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("62DB08BE-44E7-4755-8060-4BE76034732F")]
    public enum eBelraVexFlagNvEventTypeOfConn
    {
        
        eBelraVexFlagNvEventTypeOfConn_bound = 1,
        
        eBelraVexFlagNvEventTypeOfConn_boundtohost = 2,
    }
    
    /// <summary>
    /// unknown is 0, so a field left at default reads as unknown. The named values run 0 to 4 with
    /// no gaps.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("D8361446-3575-44C2-A157-F06C7E6DCDC1")]
    public enum eBelraVexApplicationType
    {
        
        eBelraVexApplicationType_unknown = 0,
        
        eBelraVexApplicationType_MIP_withouthost = 1,
        
        eBelraVexApplicationType_neuronchip = 2,
        
        eBelraVexApplicationType_hostselection = 3,
        
        eBelraVexApplicationType_intfcselection = 4,
    }
    
    /// <summary>
    /// notattached is 0 and is therefore what default(eBelraVexAttachment) gives. The test and full
    /// modes are 1 and 2.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("0B811FEC-DAC7-4F70-873D-D54FCD75D7DD")]
    public enum eBelraVexAttachment
    {
        
        eBelraVexAttachment_notattached = 0,
        
        eBelraVexAttachment_attachmodetest = 1,
        
        eBelraVexAttachment_attachmodefull = 2,
    }
    
    /// <summary>
    /// All values are negative and sit apart from eBelraVexClasses, which starts at 0. The two sets
    /// therefore do not overlap numerically.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("DE568EB7-B7E9-4747-81C3-69C50DF2DF40")]
    public enum eBelraVexClassedExtension
    {
        
        /// <summary>
        /// The first five members run from -1 down to -5 with no gaps.
        /// </summary>
        eBelraVexClassedExtension_NLStartMaker = -1,
        
        eBelraVexClassedExtension_NLStartUtil = -2,
        
        eBelraVexClassedExtension_NLStartOPC = -3,
        
        eBelraVexClassedExtension_LOOMserverBrowser = -4,
        
        eBelraVexClassedExtension_oem64notinstall = -5,
        
        /// <summary>
        /// reserved sits at -100, leaving -6 to -99 unnamed, so a range check from -5 to -1 would
        /// miss it.
        /// </summary>
        eBelraVexClassedExtension_reserved = -100,
    }
    
    /// <summary>
    /// Values run 0 to 44 with no gaps, so a value v is named exactly when 0 &lt;= v &lt;= 44. A
    /// plural-named member is usually followed by its singular one (devices 6, device 7), but
    /// configurations 18 is followed by two members (19 and 20), and 39 to 42 stand alone. A
    /// singular member therefore cannot be computed as the plural plus 1.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9CF1E986-D23C-4F13-A9E8-3FE1D6F9E9BB")]
    public enum eBelraVexClasses
    {
        
        eBelraVexClass_objectserver = 0,
        
        eBelraVexClass_projects = 1,
        
        eBelraVexClass_project = 2,
        
        eBelraVexClass_projectsettings = 3,
        
        eBelraVexClass_folders = 4,
        
        eBelraVexClass_folder = 5,
        
        eBelraVexClass_devices = 6,
        
        eBelraVexClass_device = 7,
        
        eBelraVexClass_templates = 8,
        
        eBelraVexClass_template = 9,
        
        eBelraVexClass_extensions = 10,
        
        eBelraVexClass_extension = 11,
        
        eBelraVexClass_msgtags = 12,
        
        eBelraVexClass_msgtag = 13,
        
        eBelraVexClass_networkvariables = 14,
        
        eBelraVexClass_networkvariable = 15,
        
        eBelraVexClass_lonmarkobjects = 16,
        
        eBelraVexClass_lonmarkobject = 17,
        
        eBelraVexClass_configurations = 18,
        
        eBelraVexClass_configurationdevice = 19,
        
        eBelraVexClass_configurationtemplate = 20,
        
        eBelraVexClass_interfaces = 21,
        
        eBelraVexClass_interface = 22,
        
        eBelraVexClass_channels = 23,
        
        eBelraVexClass_channel = 24,
        
        eBelraVexClass_subnets = 25,
        
        eBelraVexClass_subnet = 26,
        
        eBelraVexClass_stdxcvrs = 27,
        
        eBelraVexClass_stdxcvr = 28,
        
        eBelraVexClass_pendingupdates = 29,
        
        eBelraVexClass_pendingupdate = 30,
        
        eBelraVexClass_nvconnections = 31,
        
        eBelraVexClass_nvconnection = 32,
        
        eBelraVexClass_groups = 33,
        
        eBelraVexClass_group = 34,
        
        eBelraVexClass_addressentries = 35,
        
        eBelraVexClass_addressentry = 36,
        
        eBelraVexClass_availableinterfaces = 37,
        
        eBelraVexClass_availableinterface = 38,
        
        eBelraVexClass_lonmarkobjectstatus = 39,
        
        eBelraVexClass_devicestatistics = 40,
        
        eBelraVexClass_ftp = 41,
        
        eBelraVexClass_scan = 42,
        
        eBelraVexClass_aliases = 43,
        
        eBelraVexClass_alias = 44,
    }
    
    /// <summary>
    /// default is 0, so an unset field selects it.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("21C45013-9954-43AA-81B5-BDE89D8E556F")]
    public enum eBelraVexClearCP
    {
        
        eBelraVexClearCP_default = 0,
        
        eBelraVexClearCP_specific = 1,
    }
    
    /// <summary>
    /// No member is 0, so default(eBelraVexClockRate) is not a named rate. An uninitialised field will
    /// not match any member.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("E0BDC888-F741-43E8-AD67-7092F3BB89EB")]
    public enum eBelraVexClockRate
    {
        
        /// <summary>
        /// The names follow a doubling series: rate in kHz = 625 × 2^(v − 1). For v = 3 this gives
        /// 625 × 4 = 2500 kHz, which is 2.5 MHz and matches the name. At v = 7 it gives 40000 kHz,
        /// matching 40 MHz.
        /// </summary>
        eBelraVexClockRate_625_khz = 1,
        
        eBelraVexClockRate_1_25_mhz = 2,
        
        eBelraVexClockRate_2_5_mhz = 3,
        
        eBelraVexClockRate_5_mhz = 4,
        
        eBelraVexClockRate_10_mhz = 5,
        
        eBelraVexClockRate_20_mhz = 6,
        
        eBelraVexClockRate_40_mhz = 7,
    }
    
    /// <summary>
    /// free is 0 and the default. The named values run 0 to 6 with no gaps.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("CCB9A656-B5E7-4C7B-B502-F0E3467B5B61")]
    public enum eBelraVexConnAddressing
    {
        
        eBelraVexConnAddressing_free = 0,
        
        eBelraVexConnAddressing_turnaround = 1,
        
        eBelraVexConnAddressing_unicast = 2,
        
        eBelraVexConnAddressing_group = 3,
        
        eBelraVexConnAddressing_grouphuge = 4,
        
        eBelraVexConnAddressing_bcwide = 5,
        
        eBelraVexConnAddressing_bcsubnet = 6,
    }
    
    /// <summary>
    /// Broadcast wide is 1 and subnet is 2 here, while in eBelraVexConnAddressing the broadcast
    /// members are 5 and 6. Casting between the two enums therefore mismatches them.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("334E9536-2C86-4228-AC59-B899F8EBEBCC")]
    public enum eBelraVexConnBroadcast
    {
        
        eBelraVexConnBroadcast_never = 0,
        
        eBelraVexConnBroadcast_wide = 1,
        
        eBelraVexConnBroadcast_subnet = 2,
    }
    
    /// <summary>
    /// noneuronid is 0, so default(eBelraVexCurrentState) reads as that state rather than as unknown.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("639A9ADC-CF24-4B9C-BB23-20E02168F266")]
    public enum eBelraVexCurrentState
    {
        
        eBelraVexCurrentState_noneuronid = 0,
        
        eBelraVexCurrentState_notinstalled = 1,
        
        eBelraVexCurrentState_pending = 2,
        
        eBelraVexCurrentState_bad = 3,
        
        /// <summary>
        /// correct is the highest value, 4, and the named states cover 0 to 4 with no gaps.
        /// </summary>
        eBelraVexCurrentState_correct = 4,
    }
    
    /// <summary>
    /// cache is 0, so an unset mode selects the cache and not the device.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("A6416061-20DA-449A-9B3E-1451BA050884")]
    public enum eBelraVexDSValueMode
    {
        
        eBelraVexDSValueMode_cache = 0,
        
        eBelraVexDSValueMode_device = 1,
    }
    
    [System.Runtime.InteropServices.GuidAttribute("F815B74C-4784-412B-887B-E0A52B776DC2")]
    public enum eBelraVexDSprop
    {
        
        /// <summary>
        /// Numbering starts at 1 and runs to 9, so 0, the default, names no property.
        /// </summary>
        eBelraVexDSprop_frequency = 1,
        
        eBelraVexDSprop_tag = 2,
        
        eBelraVexDSprop_active = 3,
        
        eBelraVexDSprop_readboundonce = 4,
        
        eBelraVexDSprop_readboundonbad = 5,
        
        eBelraVexDSprop_priority = 6,
        
        eBelraVexDSprop_auth = 7,
        
        eBelraVexDSprop_sendOnChanges = 8,
        
        eBelraVexDSprop_writeService = 9,
    }
    
    [System.Runtime.InteropServices.GuidAttribute("8ED43B8B-6A30-4B84-AA74-BF3B6D00E6AA")]
    public enum eBelraVexDeviceMode
    {
        
        /// <summary>
        /// online is 0 and therefore the default. An unset field means online, not offline.
        /// </summary>
        eBelraVexDeviceMode_online = 0,
        
        eBelraVexDeviceMode_offline = 1,
    }
    
    /// <summary>
    /// These are a separate set of numbers from eBelraVexDeviceState. Their names overlap in meaning,
    /// but the values do not line up, so do not cast one enum to the other.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("1B05045E-FC5F-45D0-B6E4-CA22D1DBFA81")]
    public enum eBelraVexDeviceSetState
    {
        
        eBelraVexDeviceSetState_apploffline = 0,
        
        eBelraVexDeviceSetState_applonline = 1,
        
        eBelraVexDeviceSetState_unconfigured = 2,
        
        eBelraVexDeviceSetState_appless = 3,
        
        eBelraVexDeviceSetState_configured = 4,

        /// <summary>
        /// offline is 5, a separate member from apploffline at 0.
        /// </summary>
        eBelraVexDeviceSetState_offline = 5,
    }
    
    /// <summary>
    /// The values are 2, 3, 4, 6, 12 and 140, with gaps and no member at 0. A min/max range test
    /// would wrongly accept 5 or 100, so checking membership needs Enum.IsDefined or a comparison
    /// against each member. default(eBelraVexDeviceState) is not a named state.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9C53176E-DB0F-4878-A229-7E3B876DF595")]
    public enum eBelraVexDeviceState
    {
        
        eBelraVexDeviceState_appl_uncnfg = 2,
        
        eBelraVexDeviceState_no_appl_uncnfg = 3,
        
        eBelraVexDeviceState_cnfg_online = 4,
        
        eBelraVexDeviceState_cnfg_offline = 6,
        
        eBelraVexDeviceState_soft_offline = 12,
        
        eBelraVexDeviceState_cnfg_bypass = 140,
    }
    
    /// <summary>
    /// none is 0, so an unset field downloads nothing. The named values run 0 to 4 with no gaps.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("5AC6E9FC-6B7F-4E74-B3AC-97A2BE9E9DC4")]
    public enum eBelraVexDownloadCP
    {
        
        eBelraVexDownloadCP_none = 0,
        
        eBelraVexDownloadCP_manufacturer = 1,
        
        eBelraVexDownloadCP_default = 2,
        
        eBelraVexDownloadCP_defaultANDspecific = 3,
        
        eBelraVexDownloadCP_specificonly = 4,
    }
    
    /// <summary>
    /// The codes fall in three bands: 0 to 10 with the LDV_ prefix, 200 to 217, and 1000 to 1002.
    /// Some names repeat across bands with different numbers, such as LDV_ALREADY_OPEN 2 and
    /// ALREADY_OPEN 200, or LDV_NOT_OPEN 3 and NOT_OPEN 201. A test for "already open" must
    /// therefore compare against both. OK is 0, the only member named as success.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("F2497D63-5225-4FCE-9DD0-61F2C61F56BD")]
    public enum eBelraVexDrvErr
    {
        
        eBelraVexDrvErr_LDV_OK = 0,
        
        eBelraVexDrvErr_LDV_NOT_FOUND = 1,
        
        eBelraVexDrvErr_LDV_ALREADY_OPEN = 2,
        
        eBelraVexDrvErr_LDV_NOT_OPEN = 3,
        
        eBelraVexDrvErr_LDV_DEVICE_ERR = 4,
        
        eBelraVexDrvErr_LDV_INVALID_DEVICE_ID = 5,
        
        eBelraVexDrvErr_LDV_NO_MSG_AVAIL = 6,
        
        eBelraVexDrvErr_LDV_NO_BUFF_AVAIL = 7,
        
        eBelraVexDrvErr_LDV_DEVICE_BUSY = 8,
        
        eBelraVexDrvErr_LDV_NO_RESOURCES = 9,
        
        eBelraVexDrvErr_LDV_INVALID_BUF_LEN = 10,
        
        eBelraVexDrvErr_ALREADY_OPEN = 200,
        
        eBelraVexDrvErr_NOT_OPEN = 201,
        
        eBelraVexDrvErr_ERROR = 202,
        
        eBelraVexDrvErr_NOT_RESET = 203,
        
        eBelraVexDrvErr_INTERNAL_ERR = 204,
        
        eBelraVexDrvErr_TIMEOUT_RESET = 205,
        
        eBelraVexDrvErr_DRIVER_INTERNAL_ERROR = 206,
        
        eBelraVexDrvErr_CANNOT_OPEN = 207,
        
        eBelraVexDrvErr_IOCTL_CALL = 208,
        
        eBelraVexDrvErr_DEVICE_ALLOC_MEM = 209,
        
        eBelraVexDrvErr_INVALID_DEVICE_ID_R = 210,
        
        eBelraVexDrvErr_TIMEOUT_READ = 211,
        
        eBelraVexDrvErr_DRIVER_R = 212,
        
        eBelraVexDrvErr_INVALID_DEVICE_ID_W = 213,
        
        eBelraVexDrvErr_TIMEOUT_WRITE = 214,
        
        eBelraVexDrvErr_DRIVER_W = 215,
        
        eBelraVexDrvErr_INVALID_DEVICE_ID_C = 216,
        
        eBelraVexDrvErr_CLOSE_DEVICE_C = 217,
        
        /// <summary>
        /// This third band starts at 1000, so a test for v &gt;= 200 also catches these three
        /// codes.
        /// </summary>
        eBelraVexDrvErr_NORESPONSE = 1000,
        
        eBelraVexDrvErr_ERRORLOADINGDLL = 1001,
        
        eBelraVexDrvErr_FAILED = 1002,
    }
    
    /// <summary>
    /// The values 0, 1 and 2 fit the int written back through errContinue after a cast.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("4FC19B20-A604-483A-96EE-F2129CA16BD4")]
    public enum eBelraVexErrMacroContinue
    {
        
        eBelraVexErrMacroContinue_no = 0,
        
        eBelraVexErrMacroContinue_yes = 1,
        
        eBelraVexErrMacroContinue_always = 2,
    }
    
    /// <summary>
    /// The values are consecutive integers from -2147221503 up to -2147221428, one step per member,
    /// while the number in each name jumps irregularly. Value and suffix therefore cannot be
    /// converted by arithmetic, only by the member list. Each value exceeds int.MaxValue when read
    /// as unsigned 32-bit, so casting such a uint to this enum needs an unchecked context.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("416393C6-82DA-4341-96D5-E4ADE9043AAD")]
    public enum eBelraVexErrorSystem
    {
        
        /// <summary>
        /// First value. As an unsigned 32-bit number it is 0x80040001, and each later member adds 1
        /// to the one before.
        /// </summary>
        eBelraVexErrorSystem_3 = -2147221503,
        
        eBelraVexErrorSystem_5 = -2147221502,
        
        eBelraVexErrorSystem_6 = -2147221501,
        
        eBelraVexErrorSystem_7 = -2147221500,
        
        eBelraVexErrorSystem_9 = -2147221499,
        
        eBelraVexErrorSystem_10 = -2147221498,
        
        eBelraVexErrorSystem_11 = -2147221497,
        
        eBelraVexErrorSystem_13 = -2147221496,
        
        eBelraVexErrorSystem_14 = -2147221495,
        
        eBelraVexErrorSystem_16 = -2147221494,
        
        eBelraVexErrorSystem_17 = -2147221493,
        
        eBelraVexErrorSystem_18 = -2147221492,
        
        eBelraVexErrorSystem_20 = -2147221491,
        
        eBelraVexErrorSystem_28 = -2147221490,
        
        eBelraVexErrorSystem_35 = -2147221489,
        
        eBelraVexErrorSystem_48 = -2147221488,
        
        eBelraVexErrorSystem_49 = -2147221487,
        
        eBelraVexErrorSystem_51 = -2147221486,
        
        eBelraVexErrorSystem_52 = -2147221485,
        
        eBelraVexErrorSystem_53 = -2147221484,
        
        eBelraVexErrorSystem_54 = -2147221483,
        
        eBelraVexErrorSystem_55 = -2147221482,
        
        eBelraVexErrorSystem_57 = -2147221481,
        
        eBelraVexErrorSystem_58 = -2147221480,
        
        eBelraVexErrorSystem_59 = -2147221479,
        
        eBelraVexErrorSystem_61 = -2147221478,
        
        eBelraVexErrorSystem_62 = -2147221477,
        
        eBelraVexErrorSystem_63 = -2147221476,
        
        eBelraVexErrorSystem_67 = -2147221475,
        
        eBelraVexErrorSystem_68 = -2147221474,
        
        eBelraVexErrorSystem_70 = -2147221473,
        
        eBelraVexErrorSystem_71 = -2147221472,
        
        eBelraVexErrorSystem_74 = -2147221471,
        
        eBelraVexErrorSystem_75 = -2147221470,
        
        eBelraVexErrorSystem_76 = -2147221469,
        
        eBelraVexErrorSystem_91 = -2147221468,
        
        eBelraVexErrorSystem_92 = -2147221467,
        
        eBelraVexErrorSystem_93 = -2147221466,
        
        eBelraVexErrorSystem_94 = -2147221465,
        
        eBelraVexErrorSystem_95 = -2147221464,
        
        eBelraVexErrorSystem_323 = -2147221463,
        
        eBelraVexErrorSystem_423 = -2147221462,
        
        eBelraVexErrorSystem_424 = -2147221461,
        
        eBelraVexErrorSystem_430 = -2147221460,
        
        eBelraVexErrorSystem_438 = -2147221459,
        
        eBelraVexErrorSystem_440 = -2147221458,
        
        eBelraVexErrorSystem_445 = -2147221457,
        
        eBelraVexErrorSystem_446 = -2147221456,
        
        eBelraVexErrorSystem_447 = -2147221455,
        
        eBelraVexErrorSystem_448 = -2147221454,
        
        eBelraVexErrorSystem_449 = -2147221453,
        
        eBelraVexErrorSystem_450 = -2147221452,
        
        eBelraVexErrorSystem_451 = -2147221451,
        
        eBelraVexErrorSystem_452 = -2147221450,
        
        eBelraVexErrorSystem_453 = -2147221449,
        
        eBelraVexErrorSystem_454 = -2147221448,
        
        eBelraVexErrorSystem_455 = -2147221447,
        
        eBelraVexErrorSystem_457 = -2147221446,
        
        eBelraVexErrorSystem_458 = -2147221445,
        
        eBelraVexErrorSystem_459 = -2147221444,
        
        eBelraVexErrorSystem_460 = -2147221443,
        
        eBelraVexErrorSystem_461 = -2147221442,
        
        eBelraVexErrorSystem_462 = -2147221441,
        
        eBelraVexErrorSystem_463 = -2147221440,

        eBelraVexErrorSystem_480 = -2147221439,
        
        eBelraVexErrorSystem_481 = -2147221438,
        
        eBelraVexErrorSystem_482 = -2147221437,
        
        eBelraVexErrorSystem_483 = -2147221436,
        
        eBelraVexErrorSystem_484 = -2147221435,
        
        eBelraVexErrorSystem_485 = -2147221434,
        
        eBelraVexErrorSystem_486 = -2147221433,
        
        eBelraVexErrorSystem_520 = -2147221432,
        
        eBelraVexErrorSystem_521 = -2147221431,
        
        eBelraVexErrorSystem_735 = -2147221430,
        
        eBelraVexErrorSystem_744 = -2147221429,
        
        /// <summary>
        /// Last value. -2147221428 minus -2147221504 is 76, which makes this 0x8004004C unsigned
        /// and the 76th consecutive member.
        /// </summary>
        eBelraVexErrorSystem_746 = -2147221428,
    }
}
