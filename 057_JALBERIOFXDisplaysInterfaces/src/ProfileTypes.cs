using System;

namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Describes the different profiles associated to an application item.
    /// </summary>
    [Flags]
    public enum ProfileTypes
    {
        /// <summary>
        /// Flags: ApplicationProfile | DeviceProfile (3) means both profiles.
        /// </summary>
        NoProfiles = 0,
        ApplicationProfile = 1,
        DeviceProfile = 2
    }
}
