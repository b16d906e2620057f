/*
 * Sends a firmware image file in kernel mode as records of a caller-chosen length, each with an
 * explicit byte address. _downloadFWRecords first slices the whole image and marks the chunks to
 * skip: those that are all 0xFF, or that fall in the boot range when boot protection is on. It
 * then sends only the other chunks, each tagged with its offset in the image. Because the skips
 * are known in advance, the last-record flag goes on the last chunk actually sent. There is no
 * retry: a failed send leaves as an exception, and otherwise Execute returns true.
 */
using JALBERIO.CommPro.Device;
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System;
using System.Collections.Generic;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.KernelModeCommands
{
    public class KMCmdDownloadCode : FwCommand
    {
        #region Local Struct

        /// <summary>
        /// Pairs a chunk with its skip decision; the constructor copies the bytes, so each entry
        /// owns its own buffer.
        /// </summary>
        private struct sFwRecord
        {
            public byte[] arrRec;
            public bool invalidChunk;

            public sFwRecord(byte[] arrRec, bool invalidChunk)
            {
                this.arrRec = new byte[arrRec.Length];
                Array.Copy(arrRec, this.arrRec, arrRec.Length);
                this.invalidChunk = invalidChunk;
            }
        }

        #endregion

        #region Parameters/Properties

        /// <summary>
        /// When _bootProtected is set, chunks at offsets from 0x0000 up to, but not including,
        /// 0x1FFF are skipped.
        /// </summary>
        private const int _kH8S2198_BOOT_START = 0x0000;
        private const int _kH8S2198_BOOT_END = 0x1FFF;

        private string _FwFilePath;
        private bool _bootProtected;
        private eFwRecordLength _recLength;
        #endregion

        public KMCmdDownloadCode(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice,
                                                    string FwFilePath, bool bootProtected,
                                                    eFwRecordLength recLength)
            : base(pctCallBack, opCallback, networkDevice, "DownloadFwCodeCommand")
        {
            _FwFilePath = FwFilePath;
            _bootProtected = bootProtected;
            _recLength = recLength;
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
            // Upload FW records
            _downloadFWRecords();
            success = true;


            return success;
        }

        #region Protected Methods

        protected virtual void _downloadFWRecords()
        {

            MotorolaInterpreter moto = new MotorolaInterpreter();

            //*************
            int noOfChunks, iChunk, offsetAddress;
            byte[] offsetB;
            byte[] address = new byte[3];
            byte[] arrRec;
            sFwRecord fwRecord;
            bool lastChunk = false;
            bool invalidChunk;

            // The enum's numeric value is used directly as the record length in bytes.
            int chunkLength = (int)_recLength;
            int addressLength = 2;

            // Address width passed to DownloadCustomRecord: 1 for the 0x20 length, and 2 for 0x80
            // or any other value.
            switch (_recLength)
            {
                case eFwRecordLength.eFWRecordLength_0x20:
                    addressLength = 1;
                    break;
                case eFwRecordLength.eFWRecordLength_0x80:
                    addressLength = 2;
                    break;
            }

            _opCallback(eFirmwareDownloadingResult.ExecutingFwDwnInProgress);
            _pctCallBack(-100f);

            byte[] arrayFirmware = moto.GetByteArray(_FwFilePath, true);

            //
            // Find the noOfChunks size
            noOfChunks = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(arrayFirmware.GetUpperBound(0) + 1) / Convert.ToDouble(chunkLength)));

            //
            // Verify all chunks and save the valid ones in a list
            List<sFwRecord> FwRecordList = new List<sFwRecord>();

            int validChuncks = 0;
            for (iChunk = 0; iChunk <= noOfChunks - 1; iChunk++)
            {
                arrRec = new byte[chunkLength];
                offsetAddress = chunkLength * iChunk;
                // Every chunk but the last is full; the last copies what remains and pads with
                // 0xFF. Example: 300 bytes in 128-byte chunks gives ceil(2.34) = 3 chunks, and the
                // last copies 44 bytes and pads 84. An empty image gives 0 chunks and no records.
                if (iChunk < noOfChunks - 1)
                {
                    Array.Copy(arrayFirmware, offsetAddress, arrRec, 0, chunkLength);
                }
                else
                {
                    Array.Copy(arrayFirmware, offsetAddress, arrRec, 0, arrayFirmware.GetUpperBound(0) - offsetAddress + 1);
                    for (int i = arrayFirmware.GetUpperBound(0) - offsetAddress + 1; i <= chunkLength - 1; i++)
                    {
                        arrRec[i] = 0xFF;
                    }
                }

                invalidChunk = Array.TrueForAll(arrRec, delegate(byte by) { return by == 0xFF; });
                if (!invalidChunk && _bootProtected && (offsetAddress >= _kH8S2198_BOOT_START) && (offsetAddress < _kH8S2198_BOOT_END))
                    invalidChunk = true;

                fwRecord = new sFwRecord(arrRec, invalidChunk);

                FwRecordList.Add(fwRecord);

                if (!invalidChunk)
                    validChuncks++;

            } // for (iChunk = 0; iChunk <= noOfChunks - 1; iChunk++)

            int iValidChunk = 0;
            for (iChunk = 0; iChunk <= noOfChunks - 1; iChunk++)
            {
                // The last valid chunk is flagged, so the final sent record carries the
                // last flag.
                if (!FwRecordList[iChunk].invalidChunk && iValidChunk == validChuncks - 1)
                    lastChunk = true;

                // Offset in the image, counted in bytes across all chunks, including skipped ones.
                offsetAddress = chunkLength * iChunk;

                if (!FwRecordList[iChunk].invalidChunk)
                {
                    iValidChunk++;

                    // BitConverter returns the offset's bytes in host order. On a little-endian
                    // host the reverse makes them big-endian, and bytes 1 to 3 are the low 24
                    // bits. Example: offset 0x180 becomes 00 01 80.
                    offsetB = BitConverter.GetBytes(offsetAddress);
                    Array.Reverse(offsetB);

                    address = new byte[3];
                    Array.Copy(offsetB, 1, address, 0, address.Length);

                    _networkDevice.DownloadCustomRecord(address, FwRecordList[iChunk].arrRec, lastChunk, addressLength);

                    // Update the progress
                    float progress = Convert.ToSingle(100) / Convert.ToSingle(validChuncks);
                    // Every call passes the same share, 100 divided by the count of sent chunks,
                    // e.g. 25 when four chunks are sent.
                    _pctCallBack(progress);
                }
            }

            // Reports 100 even when no chunk was sent.
            _pctCallBack(Convert.ToSingle(100));
            System.Threading.Thread.Sleep(200);
        }
        #endregion
    }
}
