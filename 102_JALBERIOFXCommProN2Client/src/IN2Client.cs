/*
 * Declares the contracts a client application uses to drive an N2 network. IN2Client opens and
 * closes connections, keeps the device list, and starts reads, writes, downloads, watch polling
 * and subnet operations, then reports back through events. Devices, profiles, regions and points
 * are exposed only through interfaces. The device interfaces build on each other: IN2Device sits
 * under IFxDevice, which sits under IFxMasterDevice, and I3rdPartyDevice is a separate branch
 * carrying a PRN profile. OperationResultHandler and ProgressBarHandler take the same
 * WorkerEventArgs and ProgressBarEventArgs that Worker raises for each finished or progressing
 * request.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Items.Providers;
using JALBERIO.Common.UoM;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Procedures;
using System.Runtime.CompilerServices;
using JALBERIO.CommPro;
using JALBERIO.CommPro.Compatibility;
using JALBERIO.FXCommProN2.Client.WatchedItems;
using JALBERIO.FXCommProN2.Plugin;
using JALBERIO.FX.Application;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FXCommProN2.Client.Session;

using JALBERIO.Common.Utilities;
using JALBERIO.FXCommProN2.Client.Firmware;

namespace JALBERIO.FXCommProN2.Client
{
	/// <summary>
	/// Common base of devices and points: anything that reports network or operation status changes
	/// exposes these two events.
	/// </summary>
	public interface ICommProN2Item
	{
		event NetworkStatusHandler NetworkStatusChangedEvent;
		event OperationStatusHandler OperationStatusChangedEvent;
	}

	/// <summary>
	/// Main client contract. Open, Close and Disconnect all take an IN2NetworkInterface, and
	/// CurrentN2NetworkInterface and ConnectionType expose what is in use, so callers close with
	/// the interface they opened with.
	/// </summary>
	public interface IN2Client
	{
		List<IN2NetworkInterface> GetNetworkInterfaces();
		void Open(IN2NetworkInterface COMPort, ConnectionType connType, eBaudRate BaudRate);
		void Close(IN2NetworkInterface COMPort, ConnectionType connType);
		void Connect(String connectionNumber);
		void Disconnect(IN2NetworkInterface COMPort);
		/// <summary>
		/// TimeoutMultiplier is a NetworkTimeout member whose explicit integer is what a cast to
		/// int yields, for example Slow gives 3; SetN2PointNetworkParameters takes a plain Int32
		/// under the same parameter name for a single point.
		/// </summary>
		void SetNetworkParameters(NetworkTimeout TimeoutMultiplier, Int32 NumberOfRetries);
		Boolean ReDial();
		ConnectionType ConnectionType { get; }
		IN2NetworkInterface CurrentN2NetworkInterface { get; }
		/// <summary>
		/// AddDevice takes either one address or two addresses plus the interface; AddSubNetDevice
		/// instead adds entries under an existing master device.
		/// </summary>
		void AddDevice(Int32 address1, Int32 address2, IN2NetworkInterface iface);
		void AddDevice(Int32 address, IN2NetworkInterface iface);
		void AddSubNetDevice(IFxMasterDevice masterDev, List<KeyValuePair<Int32, bool>> AddressesList, IN2NetworkInterface iface);
		void RemoveDevice(IN2Device Device);
		void ReadDeviceStatus(IN2Device Device);
		void SetDevicePollingRate(Double PollingRate);
		void StartDevicesPolling();
		void StopDevicesPolling();
		ReadOnlyCollection<IN2Device> Devices { get; }
		Boolean AppCompatibilityCheckEnabled { get; }
		AppCompatibleState CheckApplicationCompatibility(IN2Device device, String appFilePath);
		/// <summary>
		/// Each download and upload comes in single-file and list forms; the list overloads pair
		/// every file with an eJalberioFileTypeID, so several file types go to all listed devices
		/// in one call.
		/// </summary>
		Boolean DownloadFirmware(List<IN2Device> devices, String firmwareFileName, bool bootProtected);
		Boolean DownloadFirmware(List<IN2Device> devices, List<KeyValuePair<eJalberioFileTypeID, sSelectedFile>> fileList);
		Boolean DownloadApplication(List<IN2Device> devices, String ApplicationFileName);
		Boolean DownloadApplication(List<IN2Device> devices, List<KeyValuePair<eJalberioFileTypeID, String>> ListOfFilesToDownload);
		Boolean UploadFile(IN2Device devices, eJalberioFileTypeID FileType, String UploadedFileName);
		/// <summary>
		/// Point operations take lists, so one call can cover points on several devices;
		/// WriteN2Point and OverrideN2Point take a single NewValue for the whole list.
		/// </summary>
		Boolean ReadN2Point(List<ICommProN2Point> Points);
		Boolean ReadN2TemplatePoint(List<ICommProN2Point> Points, Int32 Priority);
		Boolean WriteN2Point(List<ICommProN2Point> Points, IValue NewValue);
		Boolean OverrideN2Point(List<ICommProN2Point> Points, IValue NewValue);
		Boolean ReleaseN2Point(List<ICommProN2Point> Points);
		void SetN2PointNetworkParameters(ICommProN2Point Point, Int32 TimeoutMultiplier, Int32 NumberOfRetries);
		/// <summary>
		/// Watches are added as a list but removed per point or per device, and polling can be
		/// switched per point as well as started and stopped for the whole watch list.
		/// </summary>
		void AddWatch(List<ICommProN2Point> Points);
		void RemoveWatch(ICommProN2Point Point);
		void RemoveWatchByDevice(IN2Device Device);
		void SetWatchPollingRate(ICommProN2Point Point, Double PollingRate);
		void EnableWatchPolling(ICommProN2Point point);
		void DisableWatchPolling(ICommProN2Point point);
		void StartWatchPolling();
		void StopWatchPolling();
		List<ICommProN2Point> WatchList { get; }

		/// <summary>
		/// Both take a ProcedureType, the same value every WorkerEventArgs carries, so an operation
		/// can be aborted or finalized by the kind of procedure it reported.
		/// </summary>
		void AbortOperations(ProcedureType ProcedureToAbort);
		void FinalizeOperations(ProcedureType ProcedureToFinalize);
		Int32 WorkerOccupancyPercent { get; }

		//Events
		event AddedDevicesHandler AddedDevicesEvent;
		/// <summary>
		/// The payload is the WorkerEventArgs Worker builds, with type, status, result and message;
		/// for GenericCustomPlugInType it also carries the request's ProcedureParams.
		/// </summary>
		event OperationResultHandler OperationResultEvent;
		/// <summary>
		/// ProgressBarEventArgs pairs a percentage with the ProcedureType it belongs to, plus
		/// optional UserData.
		/// </summary>
		event ProgressBarHandler ProgressBarUpdateEvent;
		event ConnectionStatusChangedHandler ConnectionStatusChanged;

		//SKIN
		void SetSkinnedDevice(IN2Device N2Device);

		/// <summary>The devices returned from a scan need to unpack the skin files and then query the profile</summary>
		void UnpackSkin();

		Boolean SendTimeSynchronization(List<IN2Device> DevicesList);
		Boolean ForceApplicationRunStatus(IFxDevice Device, eForceApplicationStatus Status);
		Boolean OpenSubNet(IFxMasterDevice Device, Boolean IsPhysical);
		Boolean CloseSubNet(IFxMasterDevice Device, Boolean ForceApplicationToRun);
		Boolean SubNet_AttachDevice(IPassThroughDevice Device);
		Boolean SubNet_DetachDevice(IPassThroughDevice Device);
		Boolean TrendUpload(IFxDevice Device, String DestinationPath, Boolean ClearBufferEnabled);
		IN2ClientPlugin IN2ClientPlugin { get; }
		ISessionManager SessionManager { get; }
	}

	public interface IN2Device : ICommProN2Item, IDisposable
	{
		List<eKeyDeviceOperation> SupportedOperations { get; }
		String Name { get; set; }
		String MeasurementSystem { get; }
		/// <summary>
		/// N2Key copies this string to key device polling requests, so requests for devices with
		/// equal N2Address get equal keys.
		/// </summary>
		String N2Address { get; }
		NetworkStatus NetworkStatus { get; }
		Boolean IsExplored { get; }
		Boolean ExploreProfile(String FilePath);
		ICommProN2Profile N2Profile { get; }
		eProfileVisualization ProfileVisualization { get; set; }
		IDataProvider GetSkinDataProvider(eMeasureSystem UoM);
		Boolean IsAttached { get; }
		IN2NetworkDevice NetworkDevice { get; }

		//SKIN
		event SkinEventHandler SkinEvent;

		//SKIN
		void DiscardProfile();

		void ReSetFwVersion();
	}

	public interface IPRNCommProN2Profile : ICommProN2Profile
	{
		IPRNHeader Header { get; }
	}

	/// <summary>
	/// FX devices add identity strings, firmware versions, run mode and error state; FxErrorCode
	/// pairs a raw byte with an eDeviceErrors member.
	/// </summary>
	public interface IFxDevice : IN2Device, ICommProN2Item, IDisposable
	{
		IFXCommProN2Profile FXN2Profile { get; }
		String SkinID { get; }
		String FamilyID { get; }
		String CompleteFwVersion { get; }
		String FwVersion { get; }
		String ApplicationID { get; }
		String CustomerID { get; }
		String ProfileID { get; }
		eRunMode FxStatus { get; }
		Boolean FxErrorFlag { get; }
		KeyValuePair<Byte, eDeviceErrors> FxErrorCode { get; }

		//File Transfer
		IJalberioFileSystemInfo FileSystem { get; }

		ICommProN2ValueProvider ValueProvider { get; }
	}

	/// <summary>
	/// Master devices front a passthrough subnet: DeviceInfos describes each attached device, and
	/// the three flags report the subnet's state.
	/// </summary>
	public interface IFxMasterDevice : IFxDevice, IN2Device, ICommProN2Item, IDisposable
	{
		List<IPassthruDeviceInfo> DeviceInfos { get; }
		Boolean IsPassthruScanned { get; }
		Boolean HexModeEnabled { get; }
		Boolean IsPassThroughEnabled { get; }
	}

	public interface IJalberioFileSystemInfo
	{
		Byte FileSystemVersion { get; }
		UInt32 FileSystemSize { get; }
		List<KeyValuePair<eJalberioFileTypeID, String>> SupportedFileType { get; }
	}

	public interface I3rdPartyDevice : IN2Device, ICommProN2Item, IDisposable
	{
		/// <summary>
		/// Declaring N2Profile again with type IPRNCommProN2Profile hides IN2Device.N2Profile
		/// instead of overriding it. Code holding an IN2Device gets the ICommProN2Profile member,
		/// and an implementing class must supply both, at least one explicitly.
		/// </summary>
		IPRNCommProN2Profile N2Profile { get; }
	}

	// Class that keeps the basic information about each attached device
	//for the Passthru mode.
	public interface IPassthruDeviceInfo
	{
		Byte Address { get;  }
		eDeviceType DeviceType { get;  }
		ePassthruConnectionType ConnectionType { get;  }
		Boolean IsAttached { get; }
		Boolean IsInCollision { get; }
	}

	public interface IPassThroughDevice
	{
		/// <summary>
		/// MasterDeviceN2Address names the master by the same kind of string as
		/// IN2Device.N2Address; SubNet_AttachDevice and SubNet_DetachDevice take this interface.
		/// </summary>
		String N2Address { get; }
		String MasterDeviceN2Address { get; }
		Boolean IsAttachable { get; }
	}

	public interface ICommProN2Profile
	{
		String DeviceName { get; set; }
		List<ICommProN2Region> Regions { get; }
	}

	public interface IFXCommProN2Profile : ICommProN2Profile
	{
		List<ICommProCustomPoint> CustomPoints { get; }
	}

	public interface ICommProN2Region : IRegion
	{
		List<ICommProN2Point> N2Points { get; }
	}

	public interface ICommProN2Point : ICommProN2Item
	{
		List<eKeyPointOperation> SupportedOperations { get; }
		INetworkItem Item { get; }
		String DeviceName { get; set; }
		/// <summary>
		/// DeviceAddress, RegionIndex and ObjectNumber are the three values N2Key stores for point
		/// requests, so two points that agree on all three produce equal request keys.
		/// </summary>
		String DeviceAddress { get; }
		String LongName { get; }
		String ShortName { get; }
		/// <summary>
		/// N2Key stores this as its decimal string, so a point with ObjectNumber 12 is found by
		/// N2Key.Matches with "12".
		/// </summary>
		ushort ObjectNumber { get; }
		eDirection Direction { get; }
		ePermanence Permanence { get; }
		IValue Value { get; }
		IType Type { get; }
		String UoMLabel { get; }
		Int32 Timeout { get; }
		Double PollingRate { get; }
		Int32 NumberOfRetries { get; }
		Boolean IsOverridden { get; }
		Boolean IsReliable { get; }
		String RegionIndex { get; }
		Boolean IsPRNPoint { get; }
		Boolean IsValueValid { get; }
		Boolean IsAttached { get; }

		eWatchVisualization WatchVisualization { get; set; }

		//SKIN
		event SkinEventHandler SkinEvent;

		//SKIN
		event SkinEventHandler SkinExceptionEvent;
	}

	public interface ICommProCustomPoint : ICommProN2Point, ICommProN2Item
	{
		String RecordID { get; }
	}

	public interface IDeviceSerializationInfo
	{
		IN2Device Device { get; }
		List<SerializationResult> ReportCodes { get; }
	}

	/// <summary>
	/// Members are numbered implicitly from 0, with Scan at 0 and LoadSession at 21, so reordering
	/// them changes every stored or cast value.
	/// </summary>
	public enum ProcedureType : int
	{
		// Normal operation types
		Scan,
		DeviceStatus,
		/// <summary>
		/// Worker.Enqueue skips DevicePolling and PointPolling requests when an equal one is
		/// already queued.
		/// </summary>
		DevicePolling,
		ApplicationDownload,
		ApplicationUpload,
		PointPolling,
		TimeSynch,
		UpdateIDs,
		PointRead,
		PointWrite,
		PointOverride,
		PointRelease,
		ForceApplicationRunStatus,
		OpenSubNet,
		CloseSubNet,
		AttachDevice,
		DetachDevice,
		TrendUpload,
		ScanSubNet,
		FirmwareDownload,
		/// <summary>
		/// Worker attaches the request's ProcedureParams to the result args only for this type.
		/// </summary>
		GenericCustomPlugInType,
		LoadSession,

		// Members the callers use under these names.
		ApllicationReadFromDevice = 100,
		ApplicationReadFromFile,
		DeviceConfig,
		DeviceConfigED2,
		DeviceTrailblize
	}

	#region Session
	public enum SerializeMode
	{
		eLoad,
		eSave
	}

	public enum SerializeOperationStatus
	{
		eConnectionLoading,
		eConnectionLoaded,
		eDevicesLoading,
		eDevicesLoaded,
		eSuccess,
		eError,
		eAbort,
		eOperationDone
	}

	/// <summary>
	/// Per-device outcomes; IDeviceSerializationInfo.ReportCodes is a list, so one device can carry
	/// several of them.
	/// </summary>
	public enum SerializationResult
	{
		eDeviceSuccessLoaded,
		eDeviceNotFound,
		eDeviceIdMismatch,
		eApplicationIdMismatch,
		eFamilyIdMismatch,
		eDeviceInconsistent,
	}
	#endregion

	#region Delegates
	public delegate void AddedDevicesHandler(object sender, DevicesEventArgs dea);
	public delegate void DataHandler(object sender, DataEventArgs ddea);
	public delegate void ProgressBarHandler(object sender, ProgressBarEventArgs pbea);
	/// <summary>
	/// Same payload type as Worker.ResultEvent, so a Worker result can be passed on unchanged.
	/// </summary>
	public delegate void OperationResultHandler(object sender, WorkerEventArgs wea);
	public delegate void PointDataHandler(object sender, DataEventArgs pdea);
	public delegate void ConnectionStatusChangedHandler(object sender, ConnectionStatusChangedEventArgs ccea);
	public delegate void DeviceRestartedHandler(object sender, Object Action);
	public delegate void NetworkStatusHandler(object sender);
	public delegate void OperationStatusHandler(object sender, OperationEventArgs oea);
	// SKIN
	public delegate void SkinEventHandler(object sender, SkinActionEventArgs saea);

	/// <summary>Delegate used to trigger status update of a watched item.</summary>
	public delegate void WatchedItemEvent(Object sender, WatchedItemActionEventArgs args);
	/// <summary>Delegate used to trigger an exception on a watch items
	/// polling status</summary>
	public delegate void WatchedItemException(Object sender, WatchedItemExceptionArgs args);
	#endregion

	/// <summary>
	/// The first four members take 0 to 3 in order, and Ethernet is pinned to 4, the next value
	/// after DialUpConnection.
	/// </summary>
	public enum ConnectionType : int
	{
		N2Connection,
		DirectConnection,
		DisplayRemoteConnection,
		DialUpConnection,

		// Members the callers use under these names.
		Ethernet = 4
	}

	public enum NetworkStatus : int
	{
		Online,
		Offline,
		Undefined
	}

	/// <summary>
	/// Every member has an explicit value, so the gaps come from these numbers and not from
	/// declaration order; for example, Fast is 1 and DialUp is 10.
	/// </summary>
	public enum NetworkTimeout : int
	{
		Fast = 1,
		Medium = 2,
		Slow = 3,
		DirectConnection = 8,
		DialUp = 10,
		PassThrough = 12,
	}

	/// <summary>
	/// Values are explicit from 0 to 14 and cover download steps, upload steps and the two ID check
	/// failures.
	/// </summary>
	public enum ProcedureProgressState : int
	{
		eWaiting = 0,
		eDownloading = 1,
		eRestarting = 2,
		eDownloadOK = 3,
		eStopped = 4,
		eWaitErasingFlash = 5,
		eDownloadStarting = 6,
		eWaitForFileSystem = 7,
		eUploading = 8,
		eUploadOK = 9,
		eUploadStarting = 10,
		eNoState = 11,
		eError = 12,
		eCheckFamilyIDFailed = 13,
		eCheckCustomerIDFailed = 14
	}

	public enum SkinAction : int
	{
		Read,
		Write,
		Override,
		Release
	}

	public enum eConnectionStatusChanged : int
	{
		Closed,
		Opened,

		// Members the callers use under these names.
		ConnectionAttemptFailed = 2
	}

	/// <summary>
	/// Values start at 1, not 0, so default(eDeviceType) is none of the named members.
	/// </summary>
	public enum eDeviceType : int
	{
		FX = 0x01,
		N2Open = 0x02,
		System91 = 0x03
	}

	public enum eCloseSubNetResult : int
	{
		SubNetClosed = 0,
		SubNetClosingError = 1,
		SubNetClosingErrorForcingToRun = 2,
	}

	/// <summary>
	/// No explicit values: GenericError is 0 and each later member is one more, so inserting a
	/// member shifts every value after it.
	/// </summary>
	public enum eDeviceErrors
	{
		GenericError,
		TooManyApplication,
		UnknownObject,
		TooManyObject,
		ChecksumError,
		CDB_Error,
		DDB_Error,
		OS_Timeout,
		SDB_Error,
		ApplicationDB_Error,
		RemoteBoard_Error,
		EEprom_Error,
		Flash_Error,
		RTC_Error,
		FieldBus_Error,
		EventBufferFull,
		OS_HeapMemory_Error,
		TrendBufferFull,
		DownloadFailed,
		ResourceDB_Error,
		TrendCfgDB_Error,
		ObjectConfig_Error,
		CPdatabase_Error,
		DisplayDB_Error,
		DisplayCfg_Error,
		DisplayLen_Error,
		NoApplication,
		FxKey_Error,
		FxKey_CustomerID_Error,
		FxKeyMemoryFull,
		FxKeyDeviceID_Error,
		FxKeyEmpry,
		NoModemFound,
		MailSendingFail,
		SmsSendingFail,
		ParameterRequest_Error,
		OS_NoMoreMessage,
		ParametereSize_Error,
        Diagnostic,
		OS_Nexgen_Error,
		OS_Rtxc_Error
	}
}
