/*
 * Ends an MUI2 firmware session. After the given wait it leaves firmware mode, sets the runtime
 * rate to 9600 and identifies the device, whose reported type is not used. It does not restore
 * FwCommand._originalBaudRate, so the link stays at 9600. Execute returns false.
 */
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Threading;
using System.IO.Ports;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.MUI2Commands
{
    public class MUI2Reboot:FwCommand
    {
        private int _waitTime;

        public MUI2Reboot(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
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

            // Firmware mode is left before the rate changes, the reverse of MUI2CmdStart, which
            // entered it and then dropped to 9600.
            _networkDevice.EndFirmwareMode();
            _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600));

            int deviceType = 0;
            _networkDevice.IdentifyDevice(out deviceType, _networkDevice.GetTimeout());
            
            return doBroadcast;
        }
    }
}
