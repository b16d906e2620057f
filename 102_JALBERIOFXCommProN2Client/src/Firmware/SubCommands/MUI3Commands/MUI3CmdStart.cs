/*
 * Starts an MUI3 firmware session. Execute saves the current runtime rate into
 * FwCommand._originalBaudRate, which MUI3Reboot later restores. It then reports the start state,
 * sends record 0xE000 with payload byte 1 and waits the given time. It neither changes the rate
 * nor calls BeginFirmwareMode. Execute returns true.
 */
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.MUI3Commands
{
    public class MUI3CmdStart:FwCommand
    {
        private int _waitTime;

        public MUI3CmdStart(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice, int waitTime) : base(pctCallBack, opCallback, networkDevice,"StartFwUpgradeExternModeCommand")
        {
            _waitTime = waitTime;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingStart;
        }

        public override bool Execute()
        {
            bool doBroadcast = true;

            // Saved before anything is sent; MUI3Reboot falls back to 9600 only while this value
            // is 0.
            FwCommand._originalBaudRate = _networkDevice.RuntimeBaudRate;

            _opCallback(eFirmwareDownloadingResult.ExecutingStart);
            _sendTestMode(_waitTime);

            return doBroadcast;
        }

        protected virtual void _sendTestMode(int waitTime)
        {
            ushort recordId = 0xE000;
            byte[] byteValue = new byte[1];
            byteValue[0] = 1;

            _networkDevice.DownloadRecord(recordId, byteValue);

            System.Threading.Thread.Sleep(waitTime);
        }
    }
}
