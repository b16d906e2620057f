/*
 * Closes download mode and waits the caller's time. It then brings the host link back to the saved
 * baud rate and identifies the device. Finally it writes back the family and customer IDs that
 * DMCmdStart read before the upgrade began.
 */
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.DirectModeCommands
{
    public class DMCmdReboot : FwCommand
    {
        #region Parameters/Properties
        private int _waitTime;
        #endregion

        public DMCmdReboot(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, int waitTime)
            : base(pctCallBack, opCallback, networkDevice, "RebootCommand")
        {
            _waitTime = waitTime;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingReboot;
        }

        public override bool Execute()
        {
            //
            // Set Result
            bool success = false;

            //
            // Clang
            _opCallback(eFirmwareDownloadingResult.ExecutingReboot);

            //
            // Reset 
            _networkDevice.EndDownload();
            // The caller's wait comes before the host changes rate and talks to the device again.
            Thread.Sleep(_waitTime);

            //
            // Change to origin BR 
            if (FwCommand._originalBaudRate == 0)
                FwCommand._originalBaudRate = FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600);

            // A saved rate of 0 means none was recorded, so 9600 is used. Only the host side
            // changes here; no baud-rate record is sent.
            _networkDevice.ChangeRuntimeBaudRate(FwCommand._originalBaudRate);

            // Identify the Device for Checking
            int nodeID;
            // The device has to answer at the restored rate before its IDs are written; the node
            // id is not used.
            _networkDevice.IdentifyDevice(out nodeID, _networkDevice.GetTimeout());

            // Write Device family and customer IDs
            _writeDeviceInfo(FwCommand._familyID, FwCommand._customerID);

            Thread.Sleep(100);

            success = true;
            return success;
        }
    }
}
