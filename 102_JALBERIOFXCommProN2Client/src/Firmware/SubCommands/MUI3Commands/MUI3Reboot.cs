/*
 * Closes an MUI3 download. Execute calls EndDownload and waits the given time. It then restores
 * the runtime rate saved by MUI3CmdStart and identifies the device. Execute returns false.
 */
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.MUI3Commands
{
    public class MUI3Reboot:FwCommand
    {
        private int _waitTime;

        public MUI3Reboot(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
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

            _networkDevice.EndDownload();

            System.Threading.Thread.Sleep(_waitTime);

            // fra i risultati del test di start comm
            // qui verifico che fosse come previsto 9600
            if (FwCommand._originalBaudRate == 0)
            {
                // A value of 0 means no rate was stored in FwCommand._originalBaudRate, so 9600 is
                // used instead.
                FwCommand._originalBaudRate = FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600);
            }

            // The rate changes after the wait and before IdentifyDevice, so identification runs at
            // the restored speed.
            _networkDevice.ChangeRuntimeBaudRate(FwCommand._originalBaudRate);

            int deviceType = 0;
            _networkDevice.IdentifyDevice(out deviceType, _networkDevice.GetTimeout());

            return doBroadcast;
        }
    }
}
