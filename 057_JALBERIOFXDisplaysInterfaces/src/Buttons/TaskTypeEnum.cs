/*
 * Firmware task codes, exposed through IFirmwareTask.FirmwareTypeCode.
 */
namespace JALBERIO.FX.Displays.Interfaces.Buttons
{
    public enum TaskTypeEnum
    {
        Num1,
        Num2,
        Num4,
        FP,
        Enum,
        Page,
        System
    }
}
