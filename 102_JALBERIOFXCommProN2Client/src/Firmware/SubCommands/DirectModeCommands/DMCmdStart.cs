/*
 * Opens a direct-mode upgrade and stores state that later commands share through static FwCommand
 * fields. It drops the link to 9600, sends a control record and closes download mode. The erase,
 * calibration and reboot commands read the family and customer IDs, the old-FX15 flag and the
 * original baud rate saved here, so this command has to run first.
 */
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.DirectModeCommands
{
    public class DMCmdStart : FwCommand
    {
        #region Parameters/Properties
        private int _waitTime;
        /// <summary>
        /// The shorter constructor leaves this false, and then the old-FX15 check is never made.
        /// </summary>
        private bool _isFx15;
        #endregion

        public DMCmdStart(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, int waitTime, bool isFx15)
            : base(pctCallBack, opCallback, networkDevice, "StartFwUpgradeCommand")
        {
            _waitTime = waitTime;
            _isFx15 = isFx15;
        }

        public DMCmdStart(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, int waitTime)
            : base(pctCallBack, opCallback, networkDevice, "StartFwUpgradeCommand")
        {
            _waitTime = waitTime;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingStart;
        }

        public override bool Execute()
        {
            // Set Result
            bool success = false;

            // Clang
            _opCallback(eFirmwareDownloadingResult.ExecutingStart);

            // Read Device Family and Customer IDs
            // Must be read before sending the start command because some devices miss the information after sending the command 
            _readDeviceInfo(out FwCommand._familyID, out FwCommand._customerID);

            // Now we detect if the device is old or not
            FwCommand._oldFX15 = _isFx15 ? _isOldFX15() : false;

            // The rate in use before the upgrade; DMCmdReboot and DMCmdDownloadDevCal restore it
            // at the end.
            FwCommand._originalBaudRate = _networkDevice.RuntimeBaudRate;
            if (FwCommand._originalBaudRate != FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600))
            {
                // The device is told first, while both ends still share the old rate; the host
                // follows.
                _sendChangeBaudRate(eFwBaudRate.e9600);
                _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600));
            }

            //sendTest Mode
            _sendTestMode(_waitTime);

            //
            // START firmware downlload
            _networkDevice.EndDownload();
            success = true;

            return success;
        }

        #region Protected Methods

        /// <summary>
        /// Control record 0xFDE0 with payload 0x01, then the caller's wait before anything else is
        /// sent.
        /// </summary>
        protected virtual void _sendTestMode(int waitTime)
        {
            ushort opMode = 0xFDE0;
            byte[] data = { 0x01 };
            _networkDevice.DownloadRecord(opMode, data); // control operation Test Mode
            Thread.Sleep(waitTime);
        }

        /// <summary>
        /// Control record 0xFDB0 with the enum's numeric value as its only byte, then a 200 ms
        /// pause.
        /// </summary>
        protected virtual void _sendChangeBaudRate(eFwBaudRate bRate)
        {
            ushort opMode = 0xFDB0;
            byte[] data = { (byte)bRate };
            _networkDevice.DownloadRecord(opMode, data); // control operation BAUD Rate
            Thread.Sleep(200);
        }
        #endregion
    }
}
