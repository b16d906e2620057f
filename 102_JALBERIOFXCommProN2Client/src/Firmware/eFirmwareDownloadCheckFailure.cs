/*
 * Reasons a firmware download check can fail, such as family or customer ID mismatches,
 * application or I/O errors.
 */
namespace JALBERIO.FXCommProN2.Client.Firmware
{   
    public enum eFirmwareDownloadCheckFailure
    {
        FamilyID_Devices_Mismatch,
        CustomerID_Devices_Mismatch,

        FamilyID_ByteStream_Mismatch,
        CustomerID_ByteStream_Mismatch,
        ApplicationError,
        IOFailure,
        Fw_Version_Too_Old,
        NoDeviceSelected,
    }
}
