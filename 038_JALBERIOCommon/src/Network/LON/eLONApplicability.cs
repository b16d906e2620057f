namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// Numeric values are set explicitly, so do not renumber them.
    /// </summary>
    public enum eLONApplicability
    {
        FunctionalBlock = 1,
        Device = 0,
        NetworkVariable = 2,

        // Members the callers use under these names.
        OnlyResource = 3,
        AnyContainer = 4,
        LocalFBLock = 5,
        Off = 6,
        Config = 7,
        Local = 8,
        Mixed = 9,
        Shared = 10,
        Optional = 11,
        eLONApplicabilityOther = 12,
        eLONApplicabilityRuntime = 13,
        eLONApplicabilityConfig = 14,
        LocalDevice = 15,
        AllDevices = 16,
        ClassMembers = 17,
        strVariableApplicable = 18,
        ecConfig = 19,
        ecNone = 20,
        ecConfigProperty = 21,
        Active = 22,
        Passive = 23,
        Planned = 24,
        SCPT_APPLIC_CONST = 25,
        SCPT_APPLIC_CONFIG = 26,
        ApplicabilityNone = 27,
        ApplicabilityFunctionalBlock = 28,
        ApplicabilitySelected = 29,
    }
}
