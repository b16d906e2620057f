namespace JALBERIO.BACnet.Core
{
    public enum eBACnetNotifyType
    {
        Alarm = 0,
        Event
    }

    /// <summary>
    /// Codes are implicit, so JALBERIO is 5 because of its position after the five entries before
    /// it.
    /// </summary>
    public enum eBACnetVendorIdentifier
    {
        Ashrae = 0,
        Nist,
        TheTraneCompany,
        McQuayInternational,
        PolarSoft,
        JALBERIO
    }

    public enum eBACnetSegmentation
    {
        SegmentedBoth=0,
        SegmentedTransmit,
        SegmentedReceive,
        NoSegmentation,
    }

    /// <summary>
    /// The values 0 and 1 identify transition kinds, ToOffNormal and ToNormal.
    /// </summary>
    public enum eBACnetPriority
    {
        ToOffNormal=0,
        ToNormal=1
    }

    /// <summary>
    /// Only the first two members are explicit; DownloadRequired follows as 2 and BackupInProgress
    /// as 5.
    /// </summary>
    public enum eBACnetSystemStatus
    {
        Operational=0,
        OperationalReadOnly=1,
        DownloadRequired,
        DownloadInProgress,
        NonOperational,
        BackupInProgress,
        // Members the callers use under these names.
        NON_JALBERIO,
    }
}
