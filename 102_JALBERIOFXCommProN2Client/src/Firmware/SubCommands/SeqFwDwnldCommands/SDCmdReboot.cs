/*
 * Confirms the device came back after a download. Execute reports DeviceRestarting and calls
 * _sendCommands, which retries IdentifyDevice for up to 60 s until it returns 0. It then reads the
 * device status and throws GenericError if the status equals 5. Otherwise it pauses waitTime ms.
 * Execute returns false.
 */
using JALBERIO.FXCommProN2.Server.Interfaces;
using System;
using System.Timers;
using System.Threading;
using Timer = System.Timers.Timer;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.SeqFwDwnldCommands
{
    public class SDCmdReboot : FwCommand
    {
        /// <summary>
        /// Status value checked after reconnecting; a match makes this step fail.
        /// </summary>
        private const UInt16 KERNEL_MODE_STATUS = 5;
        private bool _timeElapsed;
        private Int32 _waitTime;

        public SDCmdReboot(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, Int32 waitTime)
            : base(pctCallBack, opCallback, networkDevice, "RebootCommand")
        {
            _waitTime = waitTime;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.DeviceRestarting;
        }

        public override Boolean Execute()
        {
            Boolean retVal = false;

            _opCallback(eFirmwareDownloadingResult.DeviceRestarting);

            _sendCommands(_waitTime);

            return retVal;
        }

        protected virtual void _sendCommands(Int32 waitTime)
        {
            int networkAddress;

            Timer timeout = new Timer(60000);
            _startTimer(timeout);

            #region wait until the connection resumes
            int rc = -1;
            // There is no sleep between attempts, so IdentifyDevice and its timeout set the pace;
            // an exception counts as a failed attempt and the loop retries.
            do
            {
                try
                {
                    rc = (int)_networkDevice.IdentifyDevice(out networkAddress, _networkDevice.GetTimeout());
                }
                catch (Exception)
                {
                }
            } while ((rc != 0) && (!_timeElapsed));
            // After the loop ends, the status is read whether or not the device answered.
            timeout.Stop();
            timeout.Dispose();
            #endregion

            #region check if the program entered into bootstrap mode
            if (_networkDevice.ReadStatus().Status == KERNEL_MODE_STATUS)
            {
                throw new FxFwException(eFxFwExceptionType.GenericError);
            }
            #endregion

            // Reached only if the status check passed; gives the device waitTime ms before the
            // next step.
            Thread.Sleep(waitTime);
        }

        #region Time management
        /// <summary>
        /// Method that starts the timer to control the time that should take to write the user settings params and value in DPT file.
        /// </summary>
        private void _startTimer(Timer timer)
        {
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
            // Set on the timer's thread; the loop sees it at its next condition check.
            _timeElapsed = true;
        }
        #endregion
    }
}
