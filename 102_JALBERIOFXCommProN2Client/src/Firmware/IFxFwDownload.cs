/*
 * Declares how a firmware download reports back and how it is driven. Progress arrives through a
 * percentage callback and a status callback that carries an eFirmwareDownloadingResult.
 * IFxFwDownload takes a network device through Update and commands through AddCommand.
 */
using JALBERIO.FXCommProN2.Server.Interfaces;

using JALBERIO.FXCommProN2.Client.Firmware.SubCommands;

using JALBERIO.FXCommProN2.Server;


namespace JALBERIO.FXCommProN2.Client.Firmware
{
    public delegate void FxFwDownloadDelegatePercent(float Percentage);
    public delegate void FxFwDownloadDelegateStatus(eFirmwareDownloadingResult Status);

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
        // Steps of the display (MUI) download.
        Init = 100,
        /// <summary>
        /// Numbering continues from Init = 100, so OpeningDevice is 101 and Aborted is 116. The
        /// first group runs from 0 to 19, so the two groups never share a value.
        /// </summary>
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

    public interface IFxFwDownload
    {
        void Update(IN2NetworkDevice netDevice);
        void AddCommand(Client.Firmware.SubCommands.FwCommand cmd);
    }
}
