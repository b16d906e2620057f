/*
 * Sends a firmware image file to the device as fixed 128-byte records in direct mode. Execute
 * reports the step, puts the device into firmware download and waits the caller's time. It then
 * turns the file into a byte image and hands it to _downloadFWRecords. That method slices the
 * image, can skip chunks made only of 0xFF, and sends each remaining chunk with retries. The
 * record number given to the device counts every chunk, sent or skipped, so it stays tied to the
 * chunk's position in the image. Execute returns true, and any failure leaves as an exception.
 */
using JALBERIO.CommPro.Device;
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.DirectModeCommands
{
    public class DMCmdDownloadCode : FwCommand
    {
        /// <summary>
        /// Every record carries exactly this many bytes; a short final chunk is padded with 0xFF.
        /// </summary>
        private const short _kChunkLength = 128;

        /// <summary>
        /// Byte range for the boot-protection test, which applies only when _bootProtected is true;
        /// both public constructors pass false.
        /// </summary>
        private const int _kBOOT_START = 0x0000;
        private const int _kBOOT_END = 0x3FFF;

        private int _waitTime;
        private string _FwFilePath;
        private bool _withoutAllFFChunks;
        private bool _bootProtected;
        private bool _withChecksumRead;

        /// <summary>
        /// This constructor is designed for sending the fw code using UART interface
        /// </summary>
        public DMCmdDownloadCode(FxFwDownloadDelegatePercent pctCallBack,
            FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice,
            int waitTime, string FwFilePath)
            : base(pctCallBack, opCallback, networkDevice, "DownloadFwCodeCommand")
        {
            _DMCmdDownloadCode(waitTime, FwFilePath, false, false, false);
        }

        /// <summary>
        /// This constructor is designed for sending the fw code using Ethernet interface
        /// </summary>
        public DMCmdDownloadCode(FxFwDownloadDelegatePercent pctCallBack,
            FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice,
            int waitTime, string FwFilePath, bool withoutAllFFChunks, bool withChecksumRead)
            : base(pctCallBack, opCallback, networkDevice, "DownloadFwCodeCommand")
        {
            _DMCmdDownloadCode(waitTime, FwFilePath, withoutAllFFChunks, false, withChecksumRead);
        }

        /// <summary>
        /// Shared initialiser for both constructors; the UART form leaves the skip and
        /// checksum-read flags false.
        /// </summary>
        private void _DMCmdDownloadCode(int waitTime, string FwFilePath, bool withoutAllFFChunks, bool bootProtected, bool withChecksumRead)
        {
            _waitTime = waitTime;
            _FwFilePath = FwFilePath;
            _withoutAllFFChunks = withoutAllFFChunks;
            _bootProtected = bootProtected;
            _withChecksumRead = withChecksumRead;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingFwDwn;
        }

        public override bool Execute()
        {
            // Set Result
            bool success = false;

            // Clang
            _opCallback(eFirmwareDownloadingResult.ExecutingFwDwn);

            //
            // Start firmware download
            _networkDevice.BeginDownloadFw();

            // The caller's pause falls between entering firmware download and reading the image
            // file, so it runs before any record is built.
            Thread.Sleep(_waitTime);

            MotorolaInterpreter moto = new MotorolaInterpreter();
            
            //
            // Get the firmware code as a byte array
            byte[] fwCode = moto.GetByteArray(_FwFilePath, true);
            var fwCodeChksum = moto.Checksum;
 
            //
            // Upload FW records
            _downloadFWRecords(fwCode);
            success = true;
            // After all code records, this optionally asks the device for record 0xFDFB; the
            // returned data is not used here.
            if (_withChecksumRead)
                _networkDevice.UploadRecord((ushort)0xFDFB);

            return success;
        }

        #region Private Methods

        /// <summary>
        /// Makes two passes over the same chunk layout. The first pass only lowers fwLength by the
        /// chunks that will be skipped, so progress is scaled to the bytes actually sent. The
        /// second pass builds and sends the records.
        /// </summary>
        private void _downloadFWRecords(byte[] arrayFirmware)
        {
            try
            {
                int lastGoodChunk;
                int tmpTxRx;
                byte[] arrRec = new byte[_kChunkLength];
                int iChunk = 0;
                int iIndex;
                bool invalidChunk;
                bool lastChunk = false;
                bool successLastDownload = false;

                _opCallback(eFirmwareDownloadingResult.ExecutingFwDwnInProgress);
                _pctCallBack(-100f);


                // Byte count of the image; when skipping is enabled it becomes the count of bytes
                // that will be sent.
                int fwLength = arrayFirmware.GetUpperBound(0) + 1;
                ushort iFwRecIterator = 0;

                iChunk = 0;
                // Index of the last image byte; the loops stop once a chunk start passes it.
                // Example: a 300-byte image gives 299 and chunk starts 0, 128 and 256; the last
                // chunk copies 44 bytes and pads 84 with 0xFF.
                lastGoodChunk = fwLength - 1;

                if (_withoutAllFFChunks)
                {

                    for (iIndex = 0; iIndex <= lastGoodChunk; iIndex += _kChunkLength)
                    {
                        if ((iIndex + _kChunkLength) <= arrayFirmware.GetUpperBound(0))
                        {
                            Array.Copy(arrayFirmware, iIndex, arrRec, 0, _kChunkLength);
                        }
                        else
                        {
                            Array.Copy(arrayFirmware, iIndex, arrRec, 0, arrayFirmware.GetUpperBound(0) - iIndex + 1);
                            for (tmpTxRx = arrayFirmware.GetUpperBound(0) - iIndex + 1; tmpTxRx <= _kChunkLength - 1; tmpTxRx++)
                            {
                                arrRec[tmpTxRx] = 0xFF;
                            }
                        }

                        // A chunk of nothing but 0xFF matches erased flash and can be skipped,
                        // except the last one, which carries the last-record flag.
                        invalidChunk = (iIndex + _kChunkLength) <= lastGoodChunk && Array.TrueForAll(arrRec, delegate(byte by) { return by == 0xFF; });
                        if (!invalidChunk && _bootProtected && ((iIndex + 1) * _kChunkLength) >= _kBOOT_START && ((iIndex + 1) * _kChunkLength) <= _kBOOT_END)
                            invalidChunk = true;

                        // Each skipped chunk takes a full 128 off the progress denominator, even
                        // when the skipped chunk is the padded tail.
                        if (invalidChunk) fwLength -= _kChunkLength;

                    }
                }

                iChunk = 0;
                for (iIndex = 0; iIndex <= lastGoodChunk; iIndex += _kChunkLength)
                {

                    lastChunk = false;
                    iChunk++;

                    if ((iIndex + _kChunkLength) <= arrayFirmware.GetUpperBound(0))
                    {
                        Array.Copy(arrayFirmware, iIndex, arrRec, 0, _kChunkLength);
                    }
                    else
                    {
                        Array.Copy(arrayFirmware, iIndex, arrRec, 0, arrayFirmware.GetUpperBound(0) - iIndex + 1);
                        for (tmpTxRx = arrayFirmware.GetUpperBound(0) - iIndex + 1; tmpTxRx <= _kChunkLength - 1; tmpTxRx++)
                        {
                            arrRec[tmpTxRx] = 0xFF;
                        }
                    }

                    // Flags the chunk that reaches past the last byte, e.g. the one starting at
                    // 256 in a 300-byte image; the 0xFF test is not applied to it, so a record
                    // with the last flag is always sent.
                    if ((iIndex + _kChunkLength) > lastGoodChunk)
                    {
                        lastChunk = true;
                    }

                    invalidChunk = false;
                    if (_withoutAllFFChunks && !lastChunk)
                        invalidChunk = Array.TrueForAll(arrRec, delegate(byte by) { return by == 0xFF; });

                    if (!invalidChunk && _bootProtected && ((iChunk + 1) * _kChunkLength) >= _kBOOT_START && ((iChunk + 1) * _kChunkLength) <= _kBOOT_END)
                        invalidChunk = true;

                    if (!invalidChunk)
                    {
                        successLastDownload = false;
                        int retryCount = 0;
                        // Only N2Exception is retried, and the sixth such failure is rethrown, so
                        // each record gets at most six attempts; any other exception leaves at
                        // once.
                        while (!successLastDownload)
                        {
                            try
                            {
                                _networkDevice.DownloadRecord(iFwRecIterator, arrRec, lastChunk);
                                successLastDownload = true;

                                // Update the progress
                                float progress = Convert.ToSingle(100) * Convert.ToSingle(_kChunkLength) / Convert.ToSingle(fwLength);
                                _pctCallBack(progress);
                            }
                            catch (N2Exception ex)
                            {
                                retryCount++;
                                if (retryCount > 5)
                                {
                                    throw ex;
                                }
                            }

                        } // while (!SuccessLastDownload)

                    }

                    // Advanced for skipped chunks too, so record n always holds image bytes n*128
                    // to n*128+127.
                    iFwRecIterator++;

                } // for (iIndex = 0; iIndex <= lastGoodChunk; iIndex += _kChunkLength)

                // A final 100 follows the loop, then a short pause before returning.
                _pctCallBack(Convert.ToSingle(100));
                System.Threading.Thread.Sleep(200);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        #endregion
    }
}
