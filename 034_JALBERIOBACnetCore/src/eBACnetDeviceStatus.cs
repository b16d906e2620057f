/*
 * Explicit values 0 to 5 name device states; Operational is 0 and so is the enum's default.
 */
using System;

namespace JALBERIO.BACnet.Core
{
    /// <summary>
    /// Summary description for eBACnetDeviceStatus.
    /// </summary>
    [Serializable()]
    public enum eBACnetDeviceStatus
    {
        Operational = 0,
        OperationalReadOnly = 1,
        DownloadRequired = 2,
        DownloadInProgress = 3,
        NonOperational = 4,
        BackupInProgress = 5
    }
}
