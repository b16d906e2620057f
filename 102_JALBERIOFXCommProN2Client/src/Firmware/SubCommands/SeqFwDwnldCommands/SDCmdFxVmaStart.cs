using System;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System.Threading;
using System.Timers;
using Timer = System.Timers.Timer;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.SeqFwDwnldCommands
{
    /// <summary>
    /// Start step for the VMA variant: runs the base checks, then sets the device to Idle and waits
    /// for it to report bootloader run mode.
    /// </summary>
    public class SDCmdFxVmaStart : SDCmdStart
    {
        private const UInt16 READ_CONFIGURATION_RECORD_ID = 0xFFF7;
        private bool _timeElapsed;
        public SDCmdFxVmaStart(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, Int32 waitTime)
            : base(pctCallBack, opCallback, networkDevice, waitTime)
        {
            _waitTime = waitTime;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingStart;
        }

        public override Boolean Execute()
        {
            Boolean retVal = false;

            // Stores the current runtime baud rate before any later step changes it.
            _originalBaudRate = _networkDevice.RuntimeBaudRate;

            _opCallback(eFirmwareDownloadingResult.ExecutingStart);

            _sendCommands(_waitTime);

            return retVal;
        }

        protected override void _sendCommands(Int32 waitTime)
        {
            base._sendCommands(waitTime);

            #region set the mode operation Idle 
            // sets the mode operation Idle and check until the execution is completed.
            // This command is used by a Master Device immediately after the completion of the sequential download, 
            // to force the Slave device to reboot while remaining quite (the standard protocol download status polling 
            // process will not continue after this command is received AND accepted).
            UInt16 recordId = 0xFFF8;
            byte[] rec = new byte[2];
            rec[0] = (byte)0x00;
            rec[1] = (byte)eOperationMode.Idle;
            // The device must receive Idle before its status is polled for bootloader mode.
            _networkDevice.DownloadRecord(recordId, rec, true);

            N2DeviceStatus status = _networkDevice.ReadStatus();
            // The status is polled for at most 60 seconds; a device still not idle then fails the
            // step.
            Timer timeout = new Timer(60000);
            _startTimer(timeout);
            while ((status.RunMode != N2DeviceStatus.eRunMode.IDLE) && (!_timeElapsed))
            {
                status = _networkDevice.ReadStatus();
                Thread.Sleep(500);
            }
            timeout.Stop();
            timeout.Dispose();

            if (status.RunMode != N2DeviceStatus.eRunMode.IDLE)
            {
                throw new FxFwException(eFxFwExceptionType.GenericError);
            }
            #endregion

            Thread.Sleep(waitTime);
        }

        protected virtual void _sendChangeBaudRate(eFwBaudRate bRate)
        {
            ushort nVA = 0xFDB0;
            byte[] buffer = new byte[1];
            // The enum value is sent as a single byte to record 0xFDB0.
            buffer[0] = (byte)bRate;
            _networkDevice.DownloadRecord(nVA, buffer);
            Thread.Sleep(200);
        }

        #region Time management
        private void _startTimer(Timer timer)
        {
            timer.Elapsed += new ElapsedEventHandler(timer_Elapsed);
            timer.Enabled = true;
            timer.AutoReset = false;
            timer.Start();
        }

        private void timer_Elapsed(Object sender, ElapsedEventArgs e)
        {
            _timeElapsed = true;
        }
        #endregion
    }
}
