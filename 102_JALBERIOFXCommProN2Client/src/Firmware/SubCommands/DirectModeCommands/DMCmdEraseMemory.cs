using JALBERIO.CommPro.Device;
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.DirectModeCommands
{
    /// <summary>
    /// Erases device flash, first raising the link to the fastest speed that applies, then runs a
    /// blank check in the same mode.
    /// </summary>
    public class DMCmdEraseMemory : FwCommand
    {
        #region Local Enums

        /// <summary>
        /// Standard and EraseAll send the same erase byte; EraseAll also sends a 0x03 erase before
        /// download mode starts.
        /// </summary>
        public enum eDMEraseMode
        {
            DMEraseStandard,
            DMEraseBootProtected,
            DMEraseAll
        }

        #region Parameters/Properties

        private eFwBaudRate _newBaudRate;
        private int _waitTime;

        private eDMEraseMode _eraseMode;

        #endregion

        #endregion

        public DMCmdEraseMemory(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, int waitTime, eFwBaudRate newBaudRate, eDMEraseMode eraseMode)
            : base(pctCallBack, opCallback, networkDevice, "EraseMemoryCommand")
        {
            _waitTime = waitTime;
            _newBaudRate = newBaudRate;
            _eraseMode = eraseMode;
        }

        public DMCmdEraseMemory(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, int waitTime, eFwBaudRate newBaudRate)
            : base(pctCallBack, opCallback, networkDevice, "EraseMemoryCommand")
        {
            _waitTime = waitTime;
            _newBaudRate = newBaudRate;
            _eraseMode = eDMEraseMode.DMEraseStandard;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingErase;
        }

        public override bool Execute()
        {
            //
            // Set Result
            bool success = true;

            // Starts at 9600 and is raised to the fastest of the original, requested and (on old
            // FX15) 19200 speeds.
            int currentMaxSpeed = FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600);

            //
            // Clang
            _opCallback(eFirmwareDownloadingResult.ExecutingErase);

            //
            // Start device for erasing
            if (_eraseMode == eDMEraseMode.DMEraseAll)
            {
                _networkDevice.EndDownload();
                // With EraseAll, a type 0x03 erase is sent before download mode starts.
                _sendEraseFlash(0x03);

                Thread.Sleep(_waitTime);

                _networkDevice.EndDownload();
            }

            //
            // Start firmware downlload
            _networkDevice.BeginDownloadFw();

            Thread.Sleep(_waitTime);

            //
            // Review maximum speed before erasing the memory
            //
            if (FwCommand._originalBaudRate > currentMaxSpeed)
                currentMaxSpeed = FwCommand._originalBaudRate;

            if (FwUtils.FwGetBaudRateSpeed(_newBaudRate) > currentMaxSpeed)
                currentMaxSpeed = FwUtils.FwGetBaudRateSpeed(_newBaudRate);

            if (FwCommand._oldFX15)
            {
                if (FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e19200) > currentMaxSpeed)
                    currentMaxSpeed = FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e19200);
            }


            // At 9600 nothing is changed. Old FX15 devices get no baud command, but the host still
            // switches speed.
            if (currentMaxSpeed > FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600))
            {
                if (!FwCommand._oldFX15)
                {
                    _sendChangeBaudRate(FwUtils.FwGetBaudRateEnum(currentMaxSpeed));
                }

                // we must change the run time baud rate in any case
                _networkDevice.ChangeRuntimeBaudRate(currentMaxSpeed);
            }

            //
            // Send the command for erasing the memory (depending on the selected mode will erase boot protected ot no)
            byte opModeFlashData = 0xFF;
            switch (_eraseMode)
            {
                // Standard and DMEraseAll erase in the same way
                case eDMEraseMode.DMEraseStandard:
                case eDMEraseMode.DMEraseAll:
                    //
                    // The "0xFF" means that fw does not protect the erasing of Boot
                    // This byte is sent in the record "FDFF" to fw
                    opModeFlashData = 0xFF;
                    break;
                case eDMEraseMode.DMEraseBootProtected:
                    //
                    // The "0xFE" means that fw must protect the erasing of Boot
                    // This byte is sent in the record "FDFF" to fw
                    opModeFlashData = 0xFE;
                    break;
            }

            _sendEraseFlash(opModeFlashData);
            // The blank check must use the same mode byte as the erase, or a protected boot area
            // would report as not blank.
            _sendBlankCheckFlash(opModeFlashData);
            return success;
        }

        protected virtual void _sendChangeBaudRate(eFwBaudRate bRate)
        {
            ushort opMode = 0xFDB0;
            byte[] data = { (byte)bRate };
            _networkDevice.DownloadRecord(opMode, data); // control operation BAUD Rate
            Thread.Sleep(200);
        }

        protected virtual void _sendEraseFlash(byte memoryType)
        {
            ushort opMode = 0xFDFF;
            byte[] data = { memoryType };
            _networkDevice.DownloadRecord(opMode, data); // control operation ERASE Flash
            Thread.Sleep(200);
        }

        protected virtual void _sendBlankCheckFlash(byte memoryType)
        {
            ushort opMode = 0xFDFE;
            byte[] data = { memoryType };
            _networkDevice.DownloadRecord(opMode, data); // control operation BLANK CHECKE Flash
            Thread.Sleep(200);
        }
    }
}
