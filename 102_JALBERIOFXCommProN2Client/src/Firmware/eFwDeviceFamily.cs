namespace JALBERIO.FXCommProN2.Client.Firmware
{
    /// <summary>
    /// eFX_Family_Unknown is the default zero value, used until the family is identified.
    /// </summary>
    public enum eFwDeviceFamily
    {
        eFX_Family_Unknown,
        eFX_Family_05,
        eFX_Family_06,
        eFX_Family_07,
        eFX_Family_10,
        eFX_Family_14,
        eFX_Family_15,
        eFX_Family_16,
        eFX_Family_16Plus,
        eFX_Family_MD20,
        eFX_Family_VMA,
        eFX_Family_MUI2,
        eFX_Family_MUI3,

        // Members the callers use under these names.
        FX05 = eFX_Family_05,
        FX06 = eFX_Family_06,
        FX07 = eFX_Family_07,
        FX10 = eFX_Family_10,
        FX14 = eFX_Family_14,
        FX15 = eFX_Family_15,
        FX16 = eFX_Family_16,
        FX16P = eFX_Family_16Plus,
        MD20 = eFX_Family_MD20,
        FXVMA = eFX_Family_VMA,
        MUI2 = eFX_Family_MUI2,
        MUI3 = eFX_Family_MUI3
    }
}
