/*
 * Downloads a firmware image over a sequential-download protocol. _downloadCode sends 0x00 on
 * record 0xA042 and polls that record every 500 ms, for about 60 s at most, until its first byte
 * reads 0x00. It then prefixes the image with an 8-byte header, cuts the result into 128-byte
 * chunks and sends each chunk that is not all 0xFF on record 0xA041 with its offset. A final 0x01
 * on 0xA042 and a wait end the transfer. If the status never reaches 0x00, an FxFwException of
 * type GenericError is thrown. Execute returns false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Timers;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.SeqFwDwnldCommands
{
    public class SDCmdDownloadCode:FwCommand
    {
        protected const ushort SEQ_DWNLD_CMD_REQ_RECORD_ID = 0xA042;
        protected const ushort SEQ_DWNLD_RECORD_ID = 0xA041;
        protected const byte DATA_BLOCK_DIMENSION = 128;

        protected int _waitTime;
        protected string _FwFilePath;

        /// <summary>
        /// Set by timer_Elapsed and read by the polling loop in _downloadCode.
        /// </summary>
        protected bool _timeElapsed;

        public SDCmdDownloadCode(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice,string FwFilePath, int waitTime) : base(pctCallBack, opCallback, networkDevice,
            "DownloadCodeCommand")
        {
            _FwFilePath = FwFilePath;
            _waitTime = waitTime;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingFwDwnInProgress;
        }

        public override bool Execute()
        {
            bool doBroadcast = false;
            _opCallback(eFirmwareDownloadingResult.ExecutingFwDwnInProgress);
            _downloadCode(_waitTime);
            return doBroadcast;
        }

        protected virtual void _downloadCode(int waitTime)
        {
            ushort recordId = SEQ_DWNLD_CMD_REQ_RECORD_ID;
            byte[] byteValue = new byte[1];
            bool invalidChunk;
            bool isLastRecord = false;

            byteValue[0] = 0x00;

            _networkDevice.DownloadRecord(recordId, byteValue);

            int lastUpDwnChunk, chunk, chunksToBeSent, downloadedCount;
            float pDwnld;
            byte[] aChunk;
            sFwRecord sFwRc;

            Timer timer = new Timer(60000);
            _startTimer(timer);

            byte[] returnValue = null;

            do
            {
                // The first byte of the reply is the status; only 0x00 lets the download proceed.
                returnValue = _networkDevice.UploadRecord(recordId);

                System.Threading.Thread.Sleep(500);

            } while (returnValue[0] != 0x00 && !_timeElapsed);

            timer.Stop();
            timer.Dispose();

            if (returnValue[0] == 0x00)
            {
                MotorolaInterpreter moto = new MotorolaInterpreter();
                byte[] stream = moto.GetByteArray(_FwFilePath, true);
                int checksum = moto.Checksum;

                int currentLength = stream.Length;

                // Stream layout is the 4-byte image length, the 4-byte checksum, then the image.
                // Reversing BitConverter output gives big-endian fields on a little-endian host,
                // so a length of 1000 is stored as 00 00 03 E8.
                byte[] originalStream = new byte[stream.Length + 8];
                byte[] data = BitConverter.GetBytes(currentLength);
                Array.Reverse(data);
                Array.Copy(data, 0, originalStream, 0, 4);
                data = BitConverter.GetBytes(checksum);
                Array.Reverse(data);
                Array.Copy(data, 0, originalStream, 4, 4);
                Array.Copy(stream, 0, originalStream, 8, stream.Length);

                // The chunk count rounds up: a 1000-byte image gives 1008 bytes and ceil(1008 /
                // 128) = 8 chunks.
                lastUpDwnChunk = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(originalStream.GetUpperBound(0) + 1) / Convert.ToDouble(DATA_BLOCK_DIMENSION)));

                List<sFwRecord> records = new List<sFwRecord>();
                downloadedCount = 0;

                for (int chunkIdx = 0; chunkIdx <= lastUpDwnChunk - 1; chunkIdx++)
                {
                    aChunk = new byte[DATA_BLOCK_DIMENSION];
                    chunk = DATA_BLOCK_DIMENSION * chunkIdx;

                    if (chunkIdx < lastUpDwnChunk - 1)
                    {
                        Array.Copy(originalStream, chunk, aChunk, 0, DATA_BLOCK_DIMENSION);
                    }
                    else
                    {
                        // The last chunk takes the remaining bytes and fills the rest with 0xFF.
                        // In the 1008-byte example, chunk 7 starts at 896, holds 112 bytes and
                        // gets 16 bytes of padding.
                        Array.Copy(originalStream, chunk, aChunk, 0, originalStream.GetUpperBound(0) - chunk + 1);
                         
                        for (int byteIdx = (originalStream.GetUpperBound(0) - chunk + 1); byteIdx <= (DATA_BLOCK_DIMENSION - 1); byteIdx++)
                        {
                            aChunk[byteIdx] = 0xFF;
                        }
                    }

                    // A chunk made only of 0xFF keeps its place in the list, but it is not counted
                    // in downloadedCount and is not sent.
                    invalidChunk =  Array.TrueForAll<byte>(aChunk,delegate(byte by){return by == 0xFF;});
                    sFwRc = new sFwRecord(aChunk, chunk, invalidChunk);
                    records.Add(sFwRc);

                    if (!invalidChunk)
                    {
                        downloadedCount += 1;
                    }
                }

                recordId = SEQ_DWNLD_RECORD_ID;
                chunksToBeSent = 0;

                for (int chunkIdx = 0; chunkIdx <= lastUpDwnChunk - 1; chunkIdx++)
                {
                    // The last-record flag is tied to the last chunk that is actually sent, so
                    // trailing all-0xFF chunks that are skipped do not carry it.
                    if (chunksToBeSent == downloadedCount - 1)
                    {
                        isLastRecord = true;
                    }

                    chunk = 128 * chunkIdx;

                    // Each chunk carries its own offset, so skipped chunks leave gaps. If chunk 3
                    // is blank, chunks 2 and 4 go out with offsets 256 and 512.
                    if (!records[chunkIdx].invalidChunk)
                    {
                        chunksToBeSent += 1;
                        _networkDevice.DownloadRecord(SEQ_DWNLD_RECORD_ID, records[chunkIdx].aRecord, isLastRecord);
                        // Each sent chunk reports its share of 100 out of the non-blank count: 8
                        // chunks give 12.5 per call. If every chunk is blank, nothing is sent.
                        pDwnld = Convert.ToSingle(100) / Convert.ToSingle(downloadedCount);
                        _pctCallBack(pDwnld);
                    }
                }


                recordId = SEQ_DWNLD_CMD_REQ_RECORD_ID;
                byteValue[0] = 0x01;
                _networkDevice.DownloadRecord(recordId, byteValue);

                System.Threading.Thread.Sleep(waitTime);
                return;
            }
            else
            {
                // Reached when the timer expired before the status byte became 0x00.
                throw new FxFwException(eFxFwExceptionType.GenericError);
            }
        }

        private void _startTimer(Timer timer)
        {
            timer.Elapsed += new ElapsedEventHandler(timer_Elapsed);
            timer.Enabled = true;
            timer.AutoReset = false;
            timer.Start();
        }

        private void timer_Elapsed(object sender, ElapsedEventArgs e)
        {
            _timeElapsed = true;
        }

        /// <summary>
        /// Builds the wire form of one chunk. A non-blank chunk becomes one spare byte left at 0,
        /// then the low three bytes of the offset in big-endian order, then the data: 132 bytes in
        /// all. On a little-endian host, offset 256 gives 00 | 00 01 00 | data. A blank chunk keeps
        /// only its raw 128 bytes.
        /// </summary>
        protected struct sFwRecord
        {
            private const int SPARE_DIM = 1;
            private const int OFFSET_DIM = 3;
            private byte[] tmp;
            public byte[] aRecord;
            public bool invalidChunk;

            public sFwRecord(byte[] stream, int offset, bool invalidChunk)
            {
                int position = 0;
                this.tmp = new byte[OFFSET_DIM];
                this.invalidChunk = invalidChunk;

                if (!this.invalidChunk)
                {
                    this.aRecord = new byte[stream.Length + SPARE_DIM + OFFSET_DIM];

                    Array.Copy(BitConverter.GetBytes(offset), 0, this.tmp, 0, this.tmp.Length);
                    Array.Reverse(this.tmp);
                    Array.Copy(this.tmp, 0, this.aRecord, SPARE_DIM, this.tmp.Length);

                    position = 4;
                }
                else
                {
                    this.aRecord = new byte[stream.Length];
                }

                Array.Copy(stream, 0, this.aRecord, position, stream.Length);
            }
        }
    }
}
