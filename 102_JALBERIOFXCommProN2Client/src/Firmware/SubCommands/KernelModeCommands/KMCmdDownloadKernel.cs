/*
 * Sends a kernel image, parsed from an S-record file, to the device as one record per S-record
 * under record ID 0x91. Execute reports the kernel-download state, tries to identify the device,
 * then runs _downloadKernelCode. That method derives a 16-bit token from each record's address,
 * pads the final record, reports progress and pauses after every record. The longer constructor
 * can make it leave firmware mode at the end; the shorter one never does. Execute returns false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.IO.Ports;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.KernelModeCommands
{
    public class KMCmdDownloadKernel:FwCommand
    {
        private const short _kChunkLength = 128;
        private string _KernelFilePath;
        private bool _endDeviceFirmwareMode;
       
        public KMCmdDownloadKernel(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice, string KernelFilePath,bool endDeviceFirmwareMode) : base(pctCallBack, opCallback, networkDevice,"DownloadKernelCodeExternModeCommand")
        {
            _KernelFilePath = KernelFilePath;
            _endDeviceFirmwareMode = endDeviceFirmwareMode;
        }

        public KMCmdDownloadKernel(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice, string KernelFilePath) : base(pctCallBack, opCallback, networkDevice, "DownloadKernelCodeExternModeCommand")
        {
            _KernelFilePath = KernelFilePath;
            _endDeviceFirmwareMode = false;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingKernelDwn;
        }

        public override bool Execute()
        {
            bool doBroadcast = false;

            _opCallback(eFirmwareDownloadingResult.ExecutingKernelDwn);
            // Any exception from IdentifyDevice is caught and dropped, so the download goes ahead
            // whether or not the device answered; the reported type is not used.
            try
            {
                int deviceType = 0;
                _networkDevice.IdentifyDevice(out deviceType, _networkDevice.GetTimeout());
            }
            catch
            {
            }
            _downloadKernelCode();

            return doBroadcast;
        }

        protected virtual void _downloadKernelCode()
        {
            byte[] data;
            ushort recordToken = 0;
            bool isLastSRecord = false;

            MotorolaInterpreter oMI = new MotorolaInterpreter();

            List<SRecord> mSRecords = oMI.GetByteStreamList(_KernelFilePath);

            _opCallback(eFirmwareDownloadingResult.ExecutingKernelDwnInProgress);

            _pctCallBack(-100);

            Byte recordID = 0x91;
            Byte[] recordByte = new byte[2];

            for (int i = 0; i < mSRecords.Count; i++)
            {
                SRecord record = mSRecords[i];
                isLastSRecord = (i == (mSRecords.Count - 1));

                data = record.CompleteData;

                byte[] addresses = record.AddressByte();

                // Takes the address bytes after the first and reverses them; on a little-endian
                // host address bytes 00 12 34 give token 0x1234. More than three address bytes do
                // not fit the two-byte buffer and make Array.Copy throw.
                Array.Copy(addresses, 1, recordByte, 0, addresses.Length - 1);
                Array.Reverse(recordByte);
                recordToken = BitConverter.ToUInt16(recordByte, 0);

                // A last record that is not 16 bytes long becomes exactly 16, padded with 0xFF: 10
                // data bytes gain six 0xFF. A last record longer than 16 makes the copy throw.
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

                // Each call passes one record's share of 100, not a running total: 50 records give
                // 2.0 per call.
                _pctCallBack(Convert.ToSingle(100) / Convert.ToSingle(mSRecords.Count));

                // The 100 ms pause per record means 50 records take at least 5 s.
                System.Threading.Thread.Sleep(100);
            }

            _pctCallBack(100);
            System.Threading.Thread.Sleep(FwCommand._kWaitTime);

            if (_endDeviceFirmwareMode)
            {
                _networkDevice.EndFirmwareMode();
            }
        }

    }
}
