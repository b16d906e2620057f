/*
 * Scope values for a LON CP, each explicit except the first.
 */
namespace JALBERIO.Common.Network.LON
{
    public enum eLONScopeCP
    {
        /// <summary>
        /// First and without an initializer, Standard is 0 and the default; 1 to 4 name no member.
        /// </summary>
        Standard,
        UserUsage=5,
        UserSPID=6,

        // Members the callers use under these names.
        DeviceAndSubDevice = 7,
        Legacy = 8,
        Private = 9,
        eLONScopeCPDefaultAll = 10,
        LocalUnviolatable = 11,
        modConfigProp = 12,
        SCIsUnique = 13,
        ecDevice = 14,
        ecSubNetworkNode = 15,
        SNVT = 16,
        Configuration = 17,
        CP_SCOP_GENERAL = 19,
        CP_SCOP_INODE = 20,
        Public = 21,
    }
}
