/*
 * Sends a display calibration file to the device in kernel mode as 32-byte records, all inside one
 * begin/end download pair. Record addresses start at 0xFC00, the same base the display calibration
 * upload reads from. They rise by one per record, not by bytes. When the file length is not a
 * multiple of 32, the final record is shorter and is not padded.
 */
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System;
using System.IO;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.KernelModeCommands
{
    public class KMCmdDownloadDispCal : FwCommand
    {
        #region Parameters/Properties
        private string _dispCalPath;
        #endregion

        public KMCmdDownloadDispCal(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, string DispCalPath)
            : base(pctCallBack, opCallback, networkDevice, "DownloadDisplayCalibrationsCommand")
        {
            _dispCalPath = DispCalPath;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingDispCalDwn;
        }

        public override bool Execute()
        {
            // Set Result
            bool success = false;

            // Clang
            _opCallback(eFirmwareDownloadingResult.ExecutingDispCalDwn);


            //
            // Download display calibration records
            _downloadDisplayCalibrations();
            success = true;


            return success;
        }

        #region Protected Methods

        protected virtual void _downloadDisplayCalibrations()
        {
            //*************
            byte[] arrayDisplayCalibrations = System.IO.File.ReadAllBytes(_dispCalPath);
            int chunkLength = 32;

            ushort addressStart = 0xFC00;

            byte[] arrRec = new byte[chunkLength];
            int iIndex = 0;
            bool lastChunk = false;

            //
            // Find the noOfChunks size
            int noOfTransfers = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(arrayDisplayCalibrations.Length) / Convert.ToDouble(chunkLength)));

            _opCallback(eFirmwareDownloadingResult.ExecutingDispCalDwnInProgress);
            _pctCallBack(-100f);

            // Opened once for all records and closed by EndDownload after the loop, even when the
            // file is empty and nothing is sent.
            _networkDevice.BeginDownload();

            while (iIndex <= arrayDisplayCalibrations.GetUpperBound(0))
            {
                // A full copy happens while at least 33 bytes remain; otherwise a new array sized
                // to the rest is made. Example: a 70-byte file copies 32 bytes at starts 0 and 32,
                // then 6 bytes at 64, as records 0xFC00 to 0xFC02.
                if ((arrayDisplayCalibrations.GetUpperBound(0) - iIndex) >= chunkLength)
                {
                    Array.Copy(arrayDisplayCalibrations, iIndex, arrRec, 0, chunkLength);
                }
                else
                {
                    arrRec = new byte[arrayDisplayCalibrations.GetUpperBound(0) - iIndex + 1];
                    Array.Copy(arrayDisplayCalibrations, iIndex, arrRec, 0, arrayDisplayCalibrations.GetUpperBound(0) - iIndex + 1);
                }

                iIndex += chunkLength;
                // Set once the next start passes the last byte, so only the final record carries
                // the flag.
                if (iIndex > arrayDisplayCalibrations.GetUpperBound(0))
                    lastChunk = true;

                _networkDevice.DownloadRecord(addressStart, arrRec, lastChunk);

                // Same value on every call, 100 over the transfer count, e.g. 33.3 for three
                // records.
                float progress = Convert.ToSingle(100) / Convert.ToSingle(noOfTransfers);
                _pctCallBack(progress);

                addressStart++;


            }

            // Closes the session opened before the loop, then a final 100 is reported.
            _networkDevice.EndDownload();

            _pctCallBack(100);
            System.Threading.Thread.Sleep(200);
        }
        #endregion
    }
}
