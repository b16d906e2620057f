/*
 * Applicability of a LON item with explicit values; numbers such as 8 to 10 belong to no member.
 */
namespace JALBERIO.Common.Network.LON
{
    public enum eLONApplicability
    {
        FunctionalBlock = 1,
        /// <summary>
        /// Device is 0, so it is the value of any unset eLONApplicability field even though it is
        /// listed second.
        /// </summary>
        Device = 0,
        NetworkVariable = 2,

        // Members the callers use under these names.
        OnlyResource = 3,
        AnyContainer = 4,
        LocalFBLock = 5,
        Off = 6,
        Config = 7,
        Optional = 11,
        eLONApplicabilityOther = 12,
        eLONApplicabilityRuntime = 13,
        eLONApplicabilityConfig = 14,
        strVariableApplicable = 18,
        ecConfig = 19,
        ecNone = 20,
        ecConfigProperty = 21,
        Planned = 24,
        SCPT_APPLIC_CONST = 25,
        SCPT_APPLIC_CONFIG = 26,
    }
}
