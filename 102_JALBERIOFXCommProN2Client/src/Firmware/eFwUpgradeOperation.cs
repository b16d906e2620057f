/*
 * Operations of a firmware upgrade, including erasing flash, transferring code, kernel or
 * calibration, and changing the baud rate.
 */
namespace JALBERIO.FXCommProN2.Client.Firmware
{
    public enum eFwUpgradeOperation
    {                     
        eStartFwUpgrade,
        eEraseFlash,       
        eDownloadingFwCode,
        eDownloadingFwKernel,
        eEndFwUpgrade,
        eUploadingCalibration,
        eDownloadingCalibration,
        eChangeBaudRate      
    }
}
