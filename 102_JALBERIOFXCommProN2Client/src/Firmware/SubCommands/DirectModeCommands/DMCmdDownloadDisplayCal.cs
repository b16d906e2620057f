/*
 * Writes back the display calibration records that DMCmdUploadDisplayCal saved in
 * FwCommand._displayCalibrations, then waits 1 s and identifies the device. The write is skipped
 * when every saved record was all 0xFF. Unlike the device calibration step, nothing is read back
 * for comparison first.
 */
using JALBERIO.CommPro.Device;
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System;
using System.Threading;
using System.Collections.Generic;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.DirectModeCommands
{
    public class DMCmdDownloadDisplayCal : FwCommand
    {
        public DMCmdDownloadDisplayCal(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice)
            : base(pctCallBack, opCallback, networkDevice, "DownloadFwDownloadDeviceCalibrations")
        {
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingDeviceCalDownload;
        }

        public override bool Execute()
        {
            int iRetry = 0;

            // *************
            // download Display Calibration
            //
            if (!FwCommand._displayCalibrationsAbsent)
            {
                bool ret = false;

                // Same retry as the device calibration step: each failure closes upload and
                // download, the sixth failure throws, and 100 ms follows each attempt.
                while (!ret)
                {
                    ret = _networkDevice.BeginDownload();
                    if (!ret)
                    {
                        _networkDevice.EndUpload();
                        _networkDevice.EndDownload();
                        iRetry++;
                        if (iRetry > 5)
                            throw new Exception("Begin download failed");
                    }
                    Thread.Sleep(100);
                }

                foreach (KeyValuePair<ushort, byte[]> kvp in FwCommand._displayCalibrations)
                {
                    // The last flag goes only on the record at the address the upload step stored
                    // as last.
                    ret = (kvp.Key == FwCommand._displayCalibrationsLastAddress);
                    _networkDevice.DownloadRecord(kvp.Key, kvp.Value, ret);
                }

                _networkDevice.EndDownload();
            }
            //
            // *************

            System.Threading.Thread.Sleep(1000);

            // Identify After Devide Calibration Download
            int nodeID;
            // Runs whether or not records were written; the node id is not used.
            _networkDevice.IdentifyDevice(out nodeID, _networkDevice.GetTimeout());

            return true;
        }
    }
}
