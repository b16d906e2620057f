/*
 * Runs one sequential firmware download to a networked device: Execute identifies the device, then
 * calls _downloadCode. _downloadCode writes 0x00 to record 0xA02A and polls that record until its
 * first byte reads zero or a 60-second timer runs out. If the timer wins, it throws GenericError.
 * On a zero reading it loads the Motorola file into bytes, puts an 8-byte length-and-checksum
 * header in front, cuts the result into 128-byte chunks wrapped as sFwRecord, sends the kept
 * chunks to record 0xA029, and ends by writing 0x01 to 0xA02A. The timer methods and the polling
 * loop share the _timeElapsed flag, which is set from the timer's thread.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Threading;
using JALBERIO.CommPro.Device.Motorola;
using System.Timers;
using Timer = System.Timers.Timer;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.SeqFwDwnldCommands
{
    public class GlobalVMACmd : FwCommand
    {
        /// <summary>
        /// Command and status record: 0x00 is written to start, it is polled until it reads zero,
        /// and 0x01 is written to confirm.
        /// </summary>
        private const UInt16 SEQ_DWNLD_CMD_REQ_RECORD_ID = 0xA02A;
        /// <summary>
        /// Record that receives every data chunk.
        /// </summary>
        private const UInt16 SEQ_DWNLD_RECORD_ID = 0xA029;
        /// <summary>
        /// Image bytes per data record; every chunk is exactly this size, and the last one is
        /// padded.
        /// </summary>
        private const Byte DATA_BLOCK_DIMENSION = 128;

        private Int32 _waitTime;
        private string _FwFilePath;
        private bool _timeElapsed;

        public GlobalVMACmd(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, Int32 waitTime, string filePath)
            : base(pctCallBack, opCallback, networkDevice, "StartCommand")
        {
            _waitTime = waitTime;
            _FwFilePath = filePath;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingStart;
        }

        public override Boolean Execute()
        {
            int networkAddress;

            // The out address is not used afterwards.
            _networkDevice.IdentifyDevice(out networkAddress, _networkDevice.GetTimeout());

            // The stored _waitTime is not passed here, so the pause after the confirm write is a
            // fixed 100000 ms.
            _downloadCode(100000);
            // Returns true once the download completes; a timed-out poll shows up as an exception
            // from _downloadCode, not as false.
            return true;
        }

        protected virtual void _sendEraseFlash(byte memoryType)
        {
            ushort nVA = 0xFDFF;
            byte[] buffer = new byte[1];
            buffer[0] = memoryType;
            _networkDevice.DownloadRecord(nVA, buffer);
            Thread.Sleep(200);
        }

        protected virtual void _downloadCode(Int32 waitTime)
        {
            UInt16 recordId = SEQ_DWNLD_CMD_REQ_RECORD_ID;
            bool invalid;
            bool finalChunk;

            byte[] buffer = new byte[1];
            buffer[0] = 0x00;
            // Writing 0x00 here starts the sequence; the loop below then waits until the device
            // reads back a zero first byte.
            _networkDevice.DownloadRecord(recordId, buffer);

            int i, j, totalOfChunks, totalChunksSent;
            float progress;
            byte[] chunk;

            #region wait until Erase FLASH is executed loop
            // _startTimer sets AutoReset to false, so Elapsed fires once, 60000 ms after start,
            // and only sets _timeElapsed. The loop checks the flag after each 500 ms sleep, so it
            // can overrun the limit by up to one read plus 500 ms.
            Timer timeout = new Timer(60000);
            _startTimer(timeout);
            byte[] data = null;
            do
            {
                data = _networkDevice.UploadRecord(recordId);

                Thread.Sleep(500);
            } while ((data[0] != 0) && (!_timeElapsed));
            timeout.Stop();
            timeout.Dispose();
            #endregion

            // A nonzero byte reaches this test only when the timer ran out first, and that case
            // throws instead of downloading.
            if (data[0] == 0)
            {
                #region begin do download CP file
                // create motorolainterpreter object for read mot file
                MotorolaInterpreter motorolaInterpreter = new MotorolaInterpreter();

                // build byte array with mot file
                byte[] fileBytes = motorolaInterpreter.GetByteArray(this._FwFilePath, true);

                // get mot file checksum
                Int32 checkSum = motorolaInterpreter.Checksum;

                Int32 length = fileBytes.Length;
                // Layout: bytes 0-3 hold the image length, bytes 4-7 the checksum, then the image
                // itself; a 300-byte image gives 308 bytes.
                byte[] bytesToSend = new byte[fileBytes.Length + sizeof(Int32) + sizeof(Int32)];

                // copy length in buffer
                byte[] valueInByte = BitConverter.GetBytes(length);
                // On a little-endian host the reverse puts the most significant byte first, so a
                // length of 300 (0x12C) is stored as 00 00 01 2C.
                Array.Reverse(valueInByte);
                Array.Copy(valueInByte, 0, bytesToSend, 0, 4);

                // copy checksum in buffer
                valueInByte = BitConverter.GetBytes(checkSum);
                Array.Reverse(valueInByte);
                Array.Copy(valueInByte, 0, bytesToSend, 4, 4);

                // copy the fw in buffer
                Array.Copy(fileBytes, 0, bytesToSend, 8, fileBytes.Length);

                // figure out the total nr of chunks to send
                totalOfChunks = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(bytesToSend.GetUpperBound(0) + 1) / Convert.ToDouble(DATA_BLOCK_DIMENSION)));

                List<sFwRecord> fwRecords = new List<sFwRecord>();

                totalChunksSent = 0;
                // With 308 bytes, totalOfChunks is ceil(308 / 128) = 3, starting at offsets 0, 128
                // and 256.
                for (i = 0; i <= totalOfChunks - 1; ++i)
                {
                    // separate 128-byte chunks to send
                    chunk = new byte[DATA_BLOCK_DIMENSION];
                    j = DATA_BLOCK_DIMENSION * i;
                    if (i < (totalOfChunks - 1))
                    {
                        Array.Copy(bytesToSend, j, chunk, 0, DATA_BLOCK_DIMENSION);
                    }
                    else
                    {
                        // The last chunk takes what remains and pads the rest with 0xFF; for 308
                        // bytes it copies 308 - 256 = 52 bytes and fills the other 76 with 0xFF.
                        Array.Copy(bytesToSend, j, chunk, 0, (bytesToSend.GetUpperBound(0) - j + 1));
                        for (int k = (bytesToSend.GetUpperBound(0) - j + 1); k <= (DATA_BLOCK_DIMENSION - 1); ++k)
                            chunk[k] = (byte)0xFF;
                    }

                    // A chunk whose bytes are all 0xFF is skipped, except the last chunk, which is
                    // always kept so there is always a record to flag as final.
                    invalid = (i < (totalOfChunks - 1)) && Array.TrueForAll(chunk, delegate(byte by) { return by == (byte)0xFF; });

                    sFwRecord record = new sFwRecord(chunk, j, invalid);
                    fwRecords.Add(record);

                    // totalChunksSent counts only the kept chunks and is the divisor for the
                    // progress value.
                    if (!invalid)
                        totalChunksSent++;
                }

                // loop to send the data 128 byte CP file
                recordId = SEQ_DWNLD_RECORD_ID;

                int uiChunksSent = 0;
                for (i = 0; i <= totalOfChunks - 1; ++i)
                {
                    // finalChunk follows the index; because the last chunk is never marked
                    // invalid, the flagged record is always actually sent.
                    if (i == (totalOfChunks - 1))
                        finalChunk = true;
                    else
                        finalChunk = false;

                    j = DATA_BLOCK_DIMENSION * i;
                    if (!fwRecords[i].invalidChunk)
                    {
                        uiChunksSent++;

                        // if end of file
                        // bit 2 = 1 and last data in record
                        _networkDevice.DownloadRecord(SEQ_DWNLD_RECORD_ID, fwRecords[i].aRecord, finalChunk);

                        // send progress bar update notification
                        progress = Convert.ToSingle(100) / Convert.ToSingle(totalChunksSent);
                        // Each call passes the same value, 100 divided by the number of kept
                        // chunks, for example 33.33 when three are kept.
                        _pctCallBack(progress);
                    }
                }

                recordId = SEQ_DWNLD_CMD_REQ_RECORD_ID;

                // sending sequential download command and check the answer 
                // bit 2 = 0 (not error)
                // bit 4 = 1 (confirm) 
                buffer[0] = 0x01;
                // Writing 0x01 to the command record after all data records closes the sequence;
                // the sleep then gives the device waitTime ms, which is 100000 when called from
                // Execute.
                _networkDevice.DownloadRecord(recordId, buffer);
                Thread.Sleep(waitTime);
                #endregion
            }
            else // already downloaded
            {
                throw new FxFwException(eFxFwExceptionType.GenericError);
            }
        }

        #region Time management
        /// <summary>
        /// Method that starts the timer to control the time that should take to write the user settings params and value in DPT file.
        /// </summary>
        private void _startTimer(Timer timer)
        {
            // Each call adds a handler to the timer it is given; callers pass a new timer each
            // time and dispose it after their loop.
            timer.Elapsed += new ElapsedEventHandler(timer_Elapsed);
            timer.Enabled = true;
            timer.AutoReset = false;
            timer.Start();
        }

        /// <summary>
        /// Method launched when the timer has elapsed.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="e">Event.</param>
        private void timer_Elapsed(Object sender, ElapsedEventArgs e)
        {
            // Runs on a thread-pool thread; this is the only place in the class that assigns the
            // flag, and it only ever sets it to true.
            _timeElapsed = true;
        }
        #endregion

        /// <summary>
        /// Wraps one 128-byte chunk. A kept chunk becomes 132 bytes: a spare byte left zero, a
        /// 3-byte offset, then the data. A skipped chunk holds only the data, since it is never
        /// sent.
        /// </summary>
        private struct sFwRecord
        {
            private const Int32 SPARE_DIM = 1;
            private const Int32 OFFSET_DIM = 3;

            private Byte[] tmp;
            public Byte[] aRecord;

            public bool invalidChunk;

            public sFwRecord(byte[] stream, int offset, bool invalidChunk)
            {
                int offsetPos = 0;
                tmp = new byte[OFFSET_DIM];

                this.invalidChunk = invalidChunk;

                if (!this.invalidChunk)
                {
                    aRecord = new byte[stream.Length + SPARE_DIM + OFFSET_DIM];

                    // Takes the first three bytes of the offset, the low-order ones on a
                    // little-endian host, and reverses them, so offset 256 becomes 00 01 00;
                    // offsets above 0xFFFFFF lose their top byte.
                    Array.Copy(BitConverter.GetBytes(offset), 0, tmp, 0, tmp.Length);
                    Array.Reverse(tmp);
                    Array.Copy(tmp, 0, aRecord, SPARE_DIM, tmp.Length);

                    // Chunk data starts after the spare byte and the offset, at index 4.
                    offsetPos = 4;
                }
                else
                {
                    aRecord = new byte[stream.Length];
                }

                Array.Copy(stream, 0, aRecord, offsetPos, stream.Length);
            }
        }
    }
}
