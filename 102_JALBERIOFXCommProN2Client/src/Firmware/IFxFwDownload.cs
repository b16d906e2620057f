using JALBERIO.FXCommProN2.Server.Interfaces;

using JALBERIO.FXCommProN2.Client.Firmware.SubCommands;

using JALBERIO.FXCommProN2.Server;


namespace JALBERIO.FXCommProN2.Client.Firmware
{
    /// <summary>
    /// Receives download progress as a float percentage; the scale used by callers is not fixed
    /// here.
    /// </summary>
    public delegate void FxFwDownloadDelegatePercent(float Percentage);
    public delegate void FxFwDownloadDelegateStatus(eFirmwareDownloadingResult Status);

    /// <summary>
    /// Mixes final outcomes with Executing* progress stages, so a status handler must tell terminal
    /// values from intermediate ones.
    /// </summary>
    public enum eFirmwareDownloadingResult
    {
        DownloadOperationOK,

        DownloadFirmwareFileRequest,

        NotHandledError,

        DeviceHasNotFwProcedure,
        DeviceHasNoReplied,            
        DeviceHasNacked, 
        DeviceRestarting,
        KernelFileMissing,
        DispCalMissing,

        ExecutingStart,
        ExecutingDeviceCalUpload,
        ExecutingKernelDwn,
        ExecutingKernelDwnInProgress,
        ExecutingErase,     
        ExecutingFwDwn,
        ExecutingFwDwnInProgress,
        ExecutingReboot,
        ExecutingDispCalDwn,
        ExecutingDispCalDwnInProgress,
        ExecutingDeviceCalDownload,

        // Members the callers use under these names.
        NACK = DeviceHasNacked,
        NOREPLY = DeviceHasNoReplied,
        DWNC_UPLOAD_002C = ExecutingDeviceCalUpload,
        WFDL_DOWNLOAD_NR = ExecutingDeviceCalDownload,
        DWNV_WAIT_NR = DownloadFirmwareFileRequest,
        DWNV_SUCCESS = DownloadOperationOK,
        WFDL_RESTART_ERR = DeviceRestarting,
        DOWNFIRM_ERR_PROCEDURE_NOT_SET = DeviceHasNotFwProcedure,
        DWNK_START = ExecutingStart,
        DWNK_ERASE_ERR = ExecutingErase,
        DWNK_DOWN_KERNEL_ERR = ExecutingKernelDwn,
        DWNK_DOWNLOAD_KERNEL_PROGRESS_CHANGED = ExecutingKernelDwnInProgress,
        DWNK_DOWN_FIRMWARE_ERR = ExecutingFwDwn,
        DWNK_DOWNLOAD_FIRMWARE_PROGRESS_CHANGED = ExecutingFwDwnInProgress,
        DWNK_REBOOT_ERR = ExecutingReboot,
        DWNK_T3_ERR = ExecutingDispCalDwn,
        DWNK_T3_PROGRESS_CHANGED = ExecutingDispCalDwnInProgress,
        DWNK_FIRMWARE_IMAGE_NF = KernelFileMissing,
        DWNK_T3_IMAGE_NF = DispCalMissing,
        Completed = DownloadOperationOK,
        Restarting = DeviceRestarting,
        // Steps of the display (MUI) download.,
        Init = 100,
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
        Terminating,
        ErrorDuringReset,
        Aborted
    }   

    /// <summary>
    /// Subcommands are queued with AddCommand, then Update runs them against one network device.
    /// </summary>
    public interface IFxFwDownload
    {
        void Update(IN2NetworkDevice netDevice);
        void AddCommand(Client.Firmware.SubCommands.FwCommand cmd);
    }
}
