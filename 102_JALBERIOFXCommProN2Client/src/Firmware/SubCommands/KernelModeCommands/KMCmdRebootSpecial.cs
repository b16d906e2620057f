/*
 * Ends a session begun by KMCmdStartSpecial. After the given wait it leaves firmware mode and sets
 * the runtime rate to 9600, the rate KMCmdStartSpecial left the link at. It then identifies the
 * device, writes back the family and customer IDs stored in FwCommand by the start step, and
 * pauses 100 ms. Execute returns false.
 */
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Threading;
using System.IO.Ports;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.KernelModeCommands
{
    public class KMCmdRebootSpecial:FwCommand
    {
        private int _waitTime;

        /// <summary>
        /// funzionamento FXCommPro 4.5 e precedenti
        /// </summary>
        /// <param name="pctCallBack"></param>
        /// <param name="opCallback"></param>
        /// <param name="networkDevice"></param>
        /// <param name="waitTime"></param>
        public KMCmdRebootSpecial(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice, int waitTime) : base(pctCallBack, opCallback, networkDevice,"RebootCommand")
        {
            _waitTime = waitTime;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingReboot;
        }        

        public override bool Execute()
        {
            bool doBroadcast = false;

            _opCallback(eFirmwareDownloadingResult.ExecutingReboot);

            System.Threading.Thread.Sleep(_waitTime);

            _networkDevice.EndFirmwareMode();
            // Unlike KMCmdReboot, this does not restore the saved _originalBaudRate, so the link
            // stays at 9600 afterwards.
            _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600));

            int deviceType = 0;
            _networkDevice.IdentifyDevice(out deviceType, _networkDevice.GetTimeout());

            // The IDs written here are the ones KMCmdStartSpecial read before entering firmware
            // mode.
            _writeDeviceInfo(FwCommand._familyID, FwCommand._customerID);

            // wait for 100 millis
            System.Threading.Thread.Sleep(100);

            return doBroadcast;
        }
    }
}
