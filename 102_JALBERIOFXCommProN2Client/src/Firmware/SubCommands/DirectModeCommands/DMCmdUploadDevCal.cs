/*
 * Reads the device calibration records into the shared FwCommand._deviceCalibrations, which
 * DMCmdDownloadDevCal later compares and writes back. Records are read from address 0xFB00 upward,
 * one address per call, until the device flags the end. The address of that final call is kept as
 * the last address.
 */
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System;
using System.Collections.Generic;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.DirectModeCommands
{
    public class DMCmdUploadDevCal : FwCommand
    {
        public DMCmdUploadDevCal(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice)
            : base(pctCallBack, opCallback, networkDevice, "DownloadFwUploadDeviceCalibrations")
        {
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingDeviceCalUpload;
        }

        public override bool Execute()
        {
            _opCallback(eFirmwareDownloadingResult.ExecutingDeviceCalUpload);

            bool eot = false;
            bool ret = false;
            int iRetry = 0;

            // *************
            // upload device Backup Calibration
            //
            byte[] tableData;
            ushort addToUpload = 0xFB00;

            bool atThereRealValues = false;

            // The flag starts as absent and the dictionary is replaced, so each run discards what
            // an earlier run saved.
            FwCommand._deviceCalibrationsAbsent = true;

            FwCommand._deviceCalibrations = new Dictionary<ushort, byte[]>();

            // Each failure closes upload and download before the next try, the sixth failure
            // throws, and 100 ms follows every attempt.
            while (!ret)
            {
                ret = _networkDevice.BeginUpload();
                if (!ret)
                {
                    _networkDevice.EndUpload();
                    _networkDevice.EndDownload();
                    iRetry++;
                    if (iRetry > 5)
                        throw new Exception("Begin upload failed");
                }
                Thread.Sleep(100);
            }

            while (!eot)
            {
                tableData = _networkDevice.UploadRecord(addToUpload, out eot);

                // A null record is not stored, but the address still advances.
                if (tableData != null)
                {
                    FwCommand._deviceCalibrations.Add(addToUpload, tableData);

                    // The value is true when the record is all 0xFF; the first record holding any
                    // other byte clears the absent flag.
                    atThereRealValues = Array.TrueForAll(tableData, delegate(byte by) { return by == 0xFF; });
                    if (FwCommand._deviceCalibrationsAbsent && !atThereRealValues)
                        FwCommand._deviceCalibrationsAbsent = false;
                }

                addToUpload++;
            }

            // Steps back to the address that returned the end flag. Example: records at 0xFB00 and
            // 0xFB01 with the flag on 0xFB01 leave 0xFB02 after the loop, so 0xFB01 is stored.
            addToUpload--;
            FwCommand._deviceCalibrationsLastAddress = addToUpload;

            //
            // *************
            _networkDevice.EndUpload();

            return true;
        }
    }
}
