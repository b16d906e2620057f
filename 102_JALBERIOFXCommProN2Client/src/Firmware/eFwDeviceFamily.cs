/*
 * Device families used by the firmware code; eFX_Family_Unknown is 0 and therefore the enum's
 * default value.
 */
namespace JALBERIO.FXCommProN2.Client.Firmware
{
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
    }
}
