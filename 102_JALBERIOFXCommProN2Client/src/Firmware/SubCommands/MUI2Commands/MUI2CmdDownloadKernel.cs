/*
 * Sends a kernel image, parsed from an S-record file, as one record per S-record under ID 0x91.
 * Each record carries a 16-bit token from its address, and the final record is padded to 16 bytes
 * with 0xFF. Unlike the kernel-mode variant, it sends records back to back with no pause, does not
 * identify the device first and does not leave firmware mode. Execute returns false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.MUI2Commands
{
    public class MUI2CmdDownloadKernel:FwCommand
    {
        private const short _kChunkLength = 128;
        private string _KernelFilePath;

        public MUI2CmdDownloadKernel(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice, string KernelFilePath) : base(pctCallBack, opCallback, networkDevice,"DownloadKernelCodeExternModeCommand")
        {
            _KernelFilePath = KernelFilePath;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingKernelDwn;
        }

        public override bool Execute()
        {
            bool doBroadcast = false;
            _opCallback(eFirmwareDownloadingResult.ExecutingKernelDwn);
            _downloadKernelCode();
            return doBroadcast;
        }

        protected virtual void _downloadKernelCode()
        {
            byte[] data;
            ushort recordToken = 0;

            MotorolaInterpreter oMI = new MotorolaInterpreter();

            List<SRecord> mSRecords = oMI.GetByteStreamList(_KernelFilePath);

            _opCallback(eFirmwareDownloadingResult.ExecutingKernelDwnInProgress);

            _pctCallBack(-100);

            Byte recordID = 0x91;
            bool isLastSRecord = false;
            Byte[] recordByte = new byte[2];


            for (int i = 0; i < mSRecords.Count; i++)
            {
                SRecord record = mSRecords[i];
                isLastSRecord = (i == (mSRecords.Count - 1));

                data = record.CompleteData;

                byte[] addresses = record.AddressByte();

                // The token comes from the address bytes after the first, reversed; on a
                // little-endian host 00 AB CD gives 0xABCD. More than three address bytes overflow
                // the two-byte buffer and throw.
                Array.Copy(addresses, 1, recordByte, 0, addresses.Length - 1);
                Array.Reverse(recordByte);
                recordToken = BitConverter.ToUInt16(recordByte, 0);

                // A 9-byte last record becomes those 9 bytes plus seven 0xFF; a last record over
                // 16 bytes makes the copy throw.
                if (isLastSRecord && data.Length != 16)
                {
                    data = new byte[16];
                    for (int j = 0; j < data.Length; j++)
                    {
                        data[j] = 255;
                    }
                    Array.Copy(record.CompleteData, 0, data, 0, record.CompleteData.Length);
                }

                _networkDevice.DownloadRecord(recordID, recordToken, data, isLastSRecord);

                // Each call passes one record's share of 100: 40 records give 2.5 per call.
                _pctCallBack(Convert.ToSingle(100) / Convert.ToSingle(mSRecords.Count));
            }

            _pctCallBack(100);
            System.Threading.Thread.Sleep(FwCommand._kWaitTime);
        }

    }
}
