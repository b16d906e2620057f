/*
 * Gives each property its identifier number. Members are grouped by object kind rather than sorted
 * by value, so every member has an explicit number. Standard BACnet properties keep their standard
 * numbers below 512. Values from 9000 upward lie in the range BACnet leaves to vendor-proprietary
 * properties.
 */
namespace JALBERIO.BACnet.Core
{
    public enum eBACnetPropertyIdentifier
    {
        ObjectIdentifier = 75,
        ObjectName = 77,
        ObjectType = 79,
        PresentValue = 85,
        Units = 117,
        StatusFlags = 111,
        RelinquishDefault = 104,
        Reliability = 103,
        COV_Increment = 22,
        SystemStatus = 112,
        VendorName = 121,
        VendorIdentifier = 120,
        ModelName = 70,
        FirmwareRevision = 44,
        ApplicationSoftwareVersion = 12,
        Location = 58,
        Description = 28,
        ProtocolVersion = 98,
        ProtocolRevision = 139,
        ProtocolServicesSupported = 97,
        ProtocolObjectTypesSupported = 96,
        ObjectList = 76,
        MaxAPDULength = 62,
        SegmentationSupported = 107,
        MaxSegmentsAccepted = 167,
        LocalTime = 57,
        LocalDate = 56,
        UTCOffset = 119,
        DaylightSavingStatus = 24,
        APDUSegmentTimeout = 10,
        APDUTimeout = 11,
        NumberOfAPDURetries = 73,
        MaxMasters = 64,
        MaxInfoFrames = 63,
        DeviceAddressBinding = 30,
        DatabaseRevision = 155,
        ActiveCOVSubscriptions = 152,
        /// <summary>
        /// The 9000 block skips 9004, so CharSet is 9005. No member uses 9004.
        /// </summary>
        FamilyID = 9000,
        CustomerID = 9001,
        ApplicationID = 9002,
        UniqueDeviceIdentifier = 9003,
        CharSet = 9005,
        SupportedServices = 9006,
        FXStatus = 9007,
        EventState = 36,
        PriorityArray = 87,
        MinPresValue = 69,
        MaxPresValue = 65,
        OutOfService = 81,
        InactiveText = 46,
        ActiveText = 4,
        Polarity = 84,
        /// <summary>
        /// InactiveValue and ActiveValue sit in a separate block from 10002 to 10005, together with
        /// FileIdFlags and EventId. This leaves 10000 and 10001 unused.
        /// </summary>
        InactiveValue = 10003,
        ActiveValue = 10004,
        StateText = 110,
        NumberOfStates = 74,
        NotificationClass = 17,
        Priority = 86,
        AckRequired = 1,
        RecipientList = 102,
        EventType = 37,
        NotifyType = 72,
        EventParameters = 83,
        ObjectPropertyReference = 78,
        EventEnable = 35,
        /// <summary>
        /// A member added without a value takes the previous value plus one. For example, a new
        /// member placed right after AckedTransition (0) would get 1 and collide with AckRequired,
        /// so each new member needs its own explicit number.
        /// </summary>
        AckedTransition = 0,
        // Not a BACnet property: the object instance the details grid shows apart from the identifier.
        ObjectInstanceNumber = -1,
        EventTimeStamps = 130,
        EventId = 10005,
        DateList = 23,
        /// <summary>
        /// The scheduler and calendar additions use 9100 to 9114. SchedulerType (9102) is listed
        /// after FakePresentValue (9101) and the forcing and calendar entries.
        /// </summary>
        CalendarType = 9100,
        Archive = 13,
        FileAccessMethod = 41,
        FileSize = 42,
        FileType = 43,
        ModificationDate = 71,
        ReadOnly = 99,
        RecordCount = 141,
        FileIdFlags = 10002,
        EffectivePeriod = 32,
        ListOfObjectPropertyReferences = 54,
        OnForcing = 9110,
        OffForcing = 9111,
        HolidayCalendar = 9112,
        AlternateCalendar = 9113,
        SchedulerType = 9102,
        FakePresentValue = 9101,
        WeeklySchedule = 123,
        ExceptionSchedule = 38,
        // The time program of a scheduler (UIBACnetPropertiesManager shows it as a state of the present value); no object has it yet.
        TimeProgram = 9114,
    }
}
