/*
 * Names the states of a firmware download. A group of FW_ constants covers outcomes, steps and
 * errors. It is followed by a group whose names match the UI resource keys, including per-step
 * names such as fwErase524K and fwBackupDevCal.
 */
namespace JALBERIO.FXCommProN2.Client.Firmware
{    
    public enum eFxFwDwnProgressStateResx
    {
        FW_KERNEL_MISSING,
        FW_DISPCAL_MISSING,
        FW_DOWNLOAD_REQUEST,
        FW_DOWNLOAD_OK,        
        FW_RESTARTING,         
        FW_PROCEDURE_NOT_DEFINED,
        FW_EXECUTING_START,        
        FW_EXECUTING_ERASE,
        FW_EXECUTING_DWN_KRN,      
        FW_EXECUTING_DWN_KRN_INPROGRESS,
        FW_EXECUTING_DWN_FW,       
        FW_EXECUTING_DWN_FW_INPROGRESS,
        FW_EXECUTING_REBOOT,
        FW_EXECUTING_DWN_DISP_CAL,
        FW_EXECUTING_UPLOAD_DEVICE_CAL,
        FW_EXECUTING_DWN_DEVICE_CAL,
        
        /// <summary>
        /// FW_ERROR is 16, so Init here is 17 and OpeningDevice is 18. A numeric cast from
        /// eFirmwareDownloadingResult, where Init is 100, therefore does not map same-named members
        /// onto each other.
        /// </summary>
        FW_ERROR,

        // Texts of the firmware progress, named as the resource keys GENERIC.<NAME> read by the UI.
        Init,
        OpeningDevice,
        ReadBootFwVersion,
        ReadTargetCfgVersion,
        ReadCfg,
        ReadFw,
        CreateFwDwn,
        StartingDevice,
        AcknowledgingSave,
        SavingConfigBackup,
        CreatingRestartCheck,
        Download,
        DownloadCheck,
        Ready,
        Completed,
        Restarting,
        Terminating,
        fwStart,
        fwNone,
        fwReboot,
        fwDwnKernel,
        fwDwnDisplayCal,
        fwErase524K,
        fwEraseSpecial,
        fwDwnRestart,
        fwBackupDevCal,
        fwDwnDevCal,
        fwDwnok,
        fwDwnFinished,
        fwDwnError,
        fwErrorDwnKrn,
        fwErrorUlDoCal
    }
}
