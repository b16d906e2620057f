/*
 * Defines a device model's capabilities. It covers the device's identity and firmware version, its
 * object, point, event, trend and slave limits, and its supported schedulers, services, hardware
 * resources, SNVT types, channels and displays. The enums here classify device types, display
 * modes and scheduler support.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Events;
using JALBERIO.Common.Services;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Types;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Network;

namespace JALBERIO.Common.Devices
{
    /// <summary>
    /// Local and Remote take 0 and 1, and the explicit members skip 2 and 5, so those values have
    /// no name.
    /// </summary>
    public enum eFXDisplayMode
    {
        Local,
        Remote,

        // Members the callers use under these names.
        PC = 3,
        eFX203 = 4,
        OPERATOR = 6,
    }

    /// <summary>
    /// The first four members take 0 to 3; the explicit values continue from 4 and jump from 13 to
    /// 17, leaving 14 to 16 unnamed.
    /// </summary>
    public enum eDeviceType
    {
        Unknown,
        High,
        Intermediate,
        Low,

        // Members the callers use under these names.
        Control_CPU = 4,
        ApdDA = 5,
        MASTER = 6,
        H = 7,
        I = 8,
        L = 9,
        Undefined = 10,
        MasterDevice = 11,
        Standalone = 12,
        Zonemaster = 13,
        FX16 = 17,
        FX14 = 18,
        FX06 = 19,
        FX15 = 20,
        DEVICE_FACE_PLATE_MMI = 21,
        DEVICE_AS_INVARIANT = 22,
        DEVICE_TCCOMMISSIONER = 23,
    }


    /// <summary>
    /// Each member is a single bit so members can be ORed; for example OnOff | Calendar gives 6.
    /// </summary>
    [Flags]
    public enum eSchedulersSupportings
    {
        None = 0x0,
        WeekOccupancy = 0x1,
        OnOff = 0x2,
        Calendar = 0x4,
        /// <summary>
        /// All is 7, the union of 1, 2 and 4. The bits 8, 16 and 32 lie outside it, so a value
        /// carrying any of them never equals All, and (value &amp; All) == All tests for all three
        /// scheduler kinds.
        /// </summary>
        All = 0x7,

        // Members the callers use under these names.
        AS = 8,
        AS_WS = 16,
        IOM = 32,
    }

    public interface IDevice : IBaseDevice
    {
        string FamilyId { get; }

        string FWVersion { get; }

        eDeviceType DeviceType { get; }

        bool IsVirtualDevice { get; }

        bool IsIOMDevice { get; }

        int MaxNumObjects { get; }

        IList<string> Objects { get; }

        bool IsMaster { get; }

        bool SupportsGateway { get; }

        bool SupportsXtXp { get; }

        int MaxRoomSensorInstances { get; }

        short MaxNumVolatilePoints { get; }

        short MaxNumPermanentPoints { get; }

        int MaxNumEvents { get; }

        int MaxNumTrends { get; }

        int MaxNumDisplayEvents { get; }

        int MaxSlaves { get; }

        IList<IDisplayTemplate> RemoteDisplays { get; }

        IList<IDisplayTemplate> LocaleDisplays { get; }

        IDisplayTemplate GetDisplay(eFXDisplayMode mode, string DisplayName, string FWVersion);

        eSchedulersSupportings SupportedSchedulers { get; }

        bool SupportsTrends { get; }

        bool SupportsEvents { get; }

        IServices SupportedServices { get; }

        IHWResources SupportedHwResources { get; }
        
        ITypeInfoList SupportedSNVTs { get; }

        /// <summary>
        /// The full qualification picks the JALBERIO list type even though
        /// System.Collections.Generic is also imported.
        /// </summary>
        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INotificationTag> DefaultNotificationTags { get; }

        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDeviceTemplate> SupportedSlaves { get; }

        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> SupportedChannels { get; }

        int NumberOfAIChannels { get; }

        int NumberOfAOChannels { get; }

        int NumberOfDIChannels { get; }

        int NumberOfDOChannels { get; }

        int MaxNumberOfExternalIOChannels { get; }

        IEnumerable<IType> HardwareEnumTypeList { get; }

        ITrendsConfig TrendsConfiguration { get; }

        IEventsConfig EventsConfiguration { get; }

        IFwDimension FwDimension { get; }

        bool IsProtocolSupported(eProtocolProfiles ProtocolProfile);

        bool IsConfigurableMethodTarget { get; }
    }
}
