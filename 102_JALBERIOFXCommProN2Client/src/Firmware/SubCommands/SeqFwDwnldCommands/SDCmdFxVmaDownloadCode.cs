/*
 * Overrides the base download step and does the whole sequence inside _downloadCode, after Execute
 * reports ExecutingFwDwnInProgress. It identifies the device, writes 0x10 to record 0xA02A if its
 * first byte is nonzero, polls it once a second for up to 180 s until it reads zero, then writes
 * 0x00 to it. With a zero reading it builds a header-prefixed image, sends the chunks that are not
 * all 0xFF to 0xA029, and confirms with 0x01. It then sets the operation mode to Initialize and
 * polls IdentifyDevice until the device answers or a second timer runs out. Execute always returns
 * false; failures surface as exceptions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using JALBERIO.FXCommProN2;
using System.Timers;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Threading;
using JALBERIO.CommPro.Device.Motorola;
using Timer = System.Timers.Timer;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.SeqFwDwnldCommands
{
    public class SDCmdFxVmaDownloadCode : SDCmdDownloadCode
    {
        /// <summary>
        /// Operation-mode record; the mode goes in the second byte of its two-byte payload.
        /// </summary>
        private const UInt16 RECNUM_OPERATION_MODE = 0xFFF8;
        private const Int32 kTimeoutEraseFlashNotStandard = 60000;
        /// <summary>
        /// Used three ways below: as the limit for the erase poll, as the fixed sleep after the
        /// mode change, and as the base of the reconnect limit.
        /// </summary>
        private const Int32 kTimeoutEraseFlash = 180000;
        /// <summary>
        /// Pause between IdentifyDevice attempts in the reconnect loop.
        /// </summary>
        private const Int32 kTimeoutSleepStatus = 500;
        public SDCmdFxVmaDownloadCode(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, String FwFilePath, Int32 waitTime)
            : base(pctCallBack, opCallback, networkDevice, FwFilePath, waitTime)
        {
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingFwDwnInProgress;
        }

        public override Boolean Execute()
        {
            Boolean retVal = false;

            _opCallback(eFirmwareDownloadingResult.ExecutingFwDwnInProgress);

            // Passes the wait time given to the constructor as the pause after the confirm write.
            _downloadCode(_waitTime);

            return retVal;
        }

        protected override void _downloadCode(Int32 waitTime)
        {
            int networkAddress;
            UInt16 recordId = 0xA02A;
            byte[] data;
            byte[] buffer = new byte[1];
            bool invalid;
            bool finalChunk;
            Int32 totalOfChunks, i, j, totalChunksSent;
            float progress;
            byte[] chunk;

            #region Global VMA implementation
            _networkDevice.IdentifyDevice(out networkAddress, _networkDevice.GetTimeout());

            // if the sequential download record is not clear, write 0x10 to it
            data = _networkDevice.UploadRecord(recordId);
            // 0x10 is written only when the record is not already clear; the poll below then waits
            // for the device to report zero.
            if (data[0] != 0)
            {
                buffer[0] = 0x10;
                _networkDevice.DownloadRecord(recordId, buffer);
            }

            // waiting until Erase FLASH is executed loop
            try
            {
                // The Elapsed handler sets _timeElapsed, and the loop reads the record once per
                // 1000 ms sleep, so it ends at a zero reading or after about 180 s.
                Timer timeout = new Timer(kTimeoutEraseFlash);
                _startTimer(timeout);

                do
                {
                    data = _networkDevice.UploadRecord(recordId);

                    Thread.Sleep(1000);
                } while ((data[0] != 0) && (!_timeElapsed));
                timeout.Stop();
                timeout.Dispose();
            }
            catch (Exception)
            {
                // Any exception in the poll, including one from the timer setup, is treated as a
                // zero reading, so the download goes ahead.
                data[0] = 0;
            }

            // This write happens whether or not the poll reached zero; if it did not, the method
            // still throws below, after this write.
            buffer[0] = 0;
            _networkDevice.DownloadRecord(recordId, buffer);
            #endregion

            if (data[0] == 0)
            {
                #region begin to download CP file
                // create motorolainterpreter object for read mot file
                MotorolaInterpreter motorolaInterpreter = new MotorolaInterpreter();

                // build byte array with mot file
                byte[] fileBytes = motorolaInterpreter.GetByteArray(this._FwFilePath, false);

                // get mot file checksum
                Int32 checkSum = motorolaInterpreter.Checksum;

                // Same header as the data layout: a 4-byte length, then a 4-byte checksum, each
                // reversed to most significant byte first on a little-endian host; a 1000-byte
                // image gives 1008 bytes.
                Int32 lenght = fileBytes.Length;
                byte[] bytesToSend = new byte[lenght + sizeof(Int32) + sizeof(Int32)];

                // copy length in buffer
                byte[] valueInByte = BitConverter.GetBytes(lenght);
                Array.Reverse(valueInByte);
                Array.Copy(valueInByte, 0, bytesToSend, 0, valueInByte.Length);

                // copy checksum in buffer
                valueInByte = BitConverter.GetBytes(checkSum);
                Array.Reverse(valueInByte);
                Array.Copy(valueInByte, 0, bytesToSend, 4, valueInByte.Length);

                // copy the fw in buffer
                Array.Copy(fileBytes, 0, bytesToSend, 8, fileBytes.Length);

                // figure out the total nr of chunks to send
                totalOfChunks = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(bytesToSend.GetUpperBound(0) + 1) / Convert.ToDouble(DATA_BLOCK_DIMENSION)));

                List<sFwRecord> fwRecords = new List<sFwRecord>();

                totalChunksSent = 0;
                // 1008 bytes give ceil(1008 / 128) = 8 chunks, starting at offsets 0 through 896.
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
                        // For 1008 bytes the last chunk starts at 896, copies 112 bytes and pads
                        // the remaining 16 with 0xFF.
                        Array.Copy(bytesToSend, j, chunk, 0, (bytesToSend.GetUpperBound(0) - j + 1));
                        for (int k = (bytesToSend.GetUpperBound(0) - j + 1); k <= (DATA_BLOCK_DIMENSION - 1); ++k)
                            chunk[k] = (byte)0xFF;
                    }

                    // Any chunk that is entirely 0xFF is skipped here, the last one included.
                    invalid = Array.TrueForAll(chunk, delegate(byte by) { return by == (byte)0xFF; });

                    sFwRecord record = new sFwRecord(chunk, j, invalid);
                    fwRecords.Add(record);

                    // If every chunk is skipped, totalChunksSent stays 0 and the send loop
                    // transmits nothing, so the progress division is never reached.
                    if (!invalid)
                        totalChunksSent++;
                }

                recordId = 0xA029;

                int uiChunksSent = 0;
                for (i = 0; i <= totalOfChunks - 1; ++i)
                {
                    // The last chunk that is actually sent is flagged as final, even when
                    // trailing all-0xFF chunks are skipped.
                    if (!fwRecords[i].invalidChunk && (uiChunksSent == (totalChunksSent - 1)))
                        finalChunk = true;
                    else
                        finalChunk = false;

                    j = DATA_BLOCK_DIMENSION * i;
                    if (!fwRecords[i].invalidChunk)
                    {
                        uiChunksSent++;

                        // if end of file
                        // bit 2 = 1 and last data in record
                        this._networkDevice.DownloadRecord(recordId, fwRecords[i].aRecord, finalChunk);

                        // send progress bar update notification
                        progress = Convert.ToSingle(100) / Convert.ToSingle(totalChunksSent);
                        // Each call reports the same step, 100 / totalChunksSent; with 8 chunks
                        // sent that is 12.5.
                        _pctCallBack(progress);
                    }
                }

                recordId = 0xA02A;

                // sending sequential download command and check the answer 
                // bit 2 = 0 (not error)
                // bit 4 = 1 (confirm) 
                buffer[0] = 0x01;
                // 0x01 on the command record confirms the end of the data; waitTime then passes
                // before the mode change.
                this._networkDevice.DownloadRecord(recordId, buffer);
                System.Threading.Thread.Sleep(waitTime);

                byte[] rec = new byte[2];
                rec[0] = (byte)0x00;
                rec[1] = (byte)eOperationMode.Initialize;
                // Record 0xFFF8 gets 0x00 and the Initialize mode value, sent with the third
                // argument true.
                _networkDevice.DownloadRecord(RECNUM_OPERATION_MODE, rec, true);

                // A fixed 180000 ms pause comes before any attempt to reach the device again.
                System.Threading.Thread.Sleep(kTimeoutEraseFlash);

                #region wait until all params are loaded (using TIMEOUT) loop
                // Limit of 240000 ms, the 180000 erase limit plus 60000.
                int timeout = kTimeoutEraseFlash + 60000; // Kp + 1 min
                Timer timeoutT = new Timer(timeout);
                _startTimer(timeoutT);
                int rc = -1;
                do
                {
                    try
                    {
                        // A return of 0 ends the loop; nonzero results and exceptions are only
                        // written to the console, and the loop retries every 500 ms until the
                        // timer fires.
                        rc = (int)_networkDevice.IdentifyDevice(out networkAddress, _networkDevice.GetTimeout());
                        if (rc != 0)
                        {
                            Console.WriteLine("Not found...");
                        }
                        else
                        {
                            Console.WriteLine("found...");
                        }
                    }
                    catch (Exception e)
                    {
                        Console.WriteLine("Exception occurred..." + e.Message);
                    }
                    System.Threading.Thread.Sleep(kTimeoutSleepStatus);
                } while ((rc != 0) && (!_timeElapsed));
                // No error is raised if the device never answered; the method returns once the
                // limit is reached.
                timeoutT.Stop();
                timeoutT.Dispose();
                #endregion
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
            // One-shot setup: with AutoReset false, Elapsed fires once and only sets _timeElapsed,
            // which both polling loops above read.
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
            _timeElapsed = true;
        }
        #endregion
    }
}
