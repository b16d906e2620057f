/*
 * Restores the device calibration records that DMCmdUploadDevCal saved in
 * FwCommand._deviceCalibrations. It then takes the device through a fixed run of control records,
 * download-mode changes and baud-rate switches before identifying it again. The restore is skipped
 * when the saved records were all 0xFF, or when the records read back now match them in count and
 * content. The baud-rate steps depend on FwCommand._originalBaudRate and FwCommand._oldFX15, which
 * DMCmdStart sets, so this command has to run after both of those commands.
 */
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System;
using System.Collections.Generic;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.DirectModeCommands
{
    public class DMCmdDownloadDevCal : FwCommand
    {
        public DMCmdDownloadDevCal(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice)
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

            bool calEqual = false;
            // Set by the upload step when every saved record was all 0xFF; such a set is never
            // written back.
            if (FwCommand._deviceCalibrationsAbsent)
            {
                //
                // Flag indicating that the cal download has already been performed and
                // there is no need to do anything
                calEqual = true;
            }
            else
            {
                //
                // Compare device calibrations to validate if they are equal.
                Dictionary<ushort, byte[]> curDevCal = _ReadDeviceCalibrations();
                // A read that returns null, or a different number of records, counts as a
                // mismatch.
                if ((curDevCal == null) || (curDevCal.Count != FwCommand._deviceCalibrations.Count))
                {
                    calEqual = false;
                }
                else
                {
                    calEqual = true;
                    byte[] curDevCalBuffer;
                    int index;
                    foreach (KeyValuePair<ushort, byte[]> kvp in FwCommand._deviceCalibrations)
                    {
                        // Keys missing from the fresh read are passed over. For a key found in
                        // both, bytes are compared over the length of the fresh buffer, and one
                        // difference marks the whole set unequal.
                        if (curDevCal.TryGetValue(kvp.Key, out curDevCalBuffer))
                        {
                            for (index = 0; index <= curDevCalBuffer.GetUpperBound(0); index++)
                            {
                                if (curDevCalBuffer[index] != kvp.Value[index])
                                {
                                    calEqual = false;
                                    break;
                                }
                            }
                        }
                    }
                }
            }

            // if the calibration is not equal, download the calibration
            if (!calEqual)
            {
                _opCallback(eFirmwareDownloadingResult.ExecutingDeviceCalDownload);

                bool ret = false;

                // *************
                // download Device Calibration
                //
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

                foreach (KeyValuePair<ushort, byte[]> kvp in FwCommand._deviceCalibrations)
                {
                    // Only the record at the address the upload step stored as last goes out with
                    // the last flag.
                    ret = (kvp.Key == FwCommand._deviceCalibrationsLastAddress);
                    _networkDevice.DownloadRecord(kvp.Key, kvp.Value, ret);
                }

                _networkDevice.EndDownload();

                // *************
            }

            // The baud-rate record is sent at the current rate, and the host moves to 9600 only
            // afterwards so both ends change together; a 1 s wait follows.
            if (FwCommand._originalBaudRate != FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600)) {
                _sendChangeBaudRate(eFwBaudRate.e9600);
                _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600));
                System.Threading.Thread.Sleep(1000);
            }            

            // Same control address and payload that DMCmdStart sends from _sendTestMode; a 2 s
            // wait follows before download mode is closed.
            ushort flashOpMode = 0xFDE0;
            byte[] data = { 0x01 };
            _networkDevice.DownloadRecord(flashOpMode, data); //control operation flash
            Thread.Sleep(2000);
            _networkDevice.EndDownload();
            Thread.Sleep(1000);
            _networkDevice.BeginDownloadFw();
            Thread.Sleep(1000);

            // For devices detected as old FX15, the host link runs at 19200 while firmware
            // download mode is open, then returns to 9600 once it is closed.
            if (FwCommand._oldFX15)
            {
                _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e19200));
                System.Threading.Thread.Sleep(1000);
            }
            
            _networkDevice.EndDownload();

            //
            // Change the Back to 9600 after FW Load baud-rate
            if (FwCommand._oldFX15)
            {
                _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600));
            }
            //
            // Wait 5000 milliseconds
            System.Threading.Thread.Sleep(5000);
            
            //
            // Change the baud rate back to the original one
            if (FwCommand._originalBaudRate != FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600)) {
                // After the 5 s wait, the rate DMCmdStart saved is restored; if that rate was
                // 9600, nothing changes.
                _networkDevice.ChangeRuntimeBaudRate(FwCommand._originalBaudRate);
            }

            // Identify After Device Calibration Download
            int nodeID;
            // Identification runs at the restored rate; the node id it returns is not used.
            _networkDevice.IdentifyDevice(out nodeID, _networkDevice.GetTimeout());

            return true;
        }

        /// <summary>
        /// Control record 0xFDB0 carries the rate enum's numeric value as its single byte, followed
        /// by a 200 ms pause.
        /// </summary>
        protected virtual void _sendChangeBaudRate(eFwBaudRate bRate)
        {
            ushort opMode = 0xFDB0;
            byte[] data = { (byte)bRate };
            _networkDevice.DownloadRecord(opMode, data); // control operation BAUD Rate
            System.Threading.Thread.Sleep(200);
        }
    }
}
