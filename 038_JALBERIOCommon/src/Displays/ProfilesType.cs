using System;

namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Flags: both profiles together give ApplicationProfile | DeviceProfile = 3; NoProfiles (0)
    /// means not visible.
    /// </summary>
    [Flags]
    public enum ProfileTypes
    {
        NoProfiles = 0,
        ApplicationProfile = 1,
        DeviceProfile = 2,

        // Members the callers use under these names.
        None = 4,
        Logic = 8,
        Numeric = 16,
    }

    /// <summary>
    /// Selects the kind of statistics returned by IDisplayApplication.GetStatisticInfos.
    /// </summary>
    public enum StatisticType
    {
        Application,
        Memory,
    }
}
