/*
 * Reads the display calibration records into the shared FwCommand._displayCalibrations for
 * DMCmdDownloadDisplayCal to write back later. It walks addresses from 0xFC00 upward until the
 * device flags the end, and keeps the address of that last call. Unlike the device calibration
 * upload, it sends no status callback.
 */
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System;
using System.Collections.Generic;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.DirectModeCommands
{
    public class DMCmdUploadDisplayCal : FwCommand
    {
        public DMCmdUploadDisplayCal(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice)
            : base(pctCallBack, opCallback, networkDevice, "DownloadFwUploadDeviceCalibrations")
        {
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingDeviceCalUpload;
        }

        public override bool Execute()
        {
            bool eot = false;
            bool ret = false;
            int iRetry = 0;

            // *************
            // upload device Backup Calibration
            //
            byte[] tableData;
            ushort addToUpload = 0xFC00;
            bool atThereRealValues = false;

            // The flag starts as absent and the dictionary is replaced, so results from an earlier
            // run are dropped.
            FwCommand._displayCalibrationsAbsent = true;

            FwCommand._displayCalibrations = new Dictionary<ushort, byte[]>();

            // Each failed BeginUpload closes upload and download, the sixth failure throws, and
            // 100 ms follows each attempt.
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

                if (tableData != null)
                {
                    FwCommand._displayCalibrations.Add(addToUpload, tableData);

                    // The value is true when the record is all 0xFF; absent stays true only while
                    // every stored record is like that.
                    atThereRealValues = Array.TrueForAll(tableData, delegate(byte by) { return by == 0xFF; });
                    if (FwCommand._displayCalibrationsAbsent && !atThereRealValues)
                        FwCommand._displayCalibrationsAbsent = false;
                }

                addToUpload++;
            }

            // The loop ends one past the address that returned the end flag, so stepping back
            // gives that address; e.g. an end flag on 0xFC03 stores 0xFC03.
            addToUpload--;
            FwCommand._displayCalibrationsLastAddress = addToUpload;

            //
            // *************
            _networkDevice.EndUpload();

            return true;
        }
    }
}
