/*
 * Puts an MUI2 device into firmware mode. It saves the current runtime rate into
 * FwCommand._originalBaudRate, calls BeginFirmwareMode and sends start record 0xE000 with a single
 * zero byte. It then drops the runtime rate to 9600 if it is anything else and waits the given
 * time. Execute returns true. _sendChangeBaudRate sends record 0xfdb0 with an eFwBaudRate value
 * and waits a fixed 200 ms.
 */
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.MUI2Commands
{
    public class MUI2CmdStart:FwCommand
    {
        private int _waitTime;

        public MUI2CmdStart(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice, int waitTime):base(pctCallBack, opCallback, networkDevice,"StartFwUpgradeExternModeCommand")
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
            _opCallback(eFirmwareDownloadingResult.ExecutingStart);
            _sendTestMode(_waitTime);
            return doBroadcast;
        }
        
        protected virtual void _sendTestMode(int waitTime)
        {
            ushort recordId = 0xE000;
            byte[] byteValue = new byte[1];

            // This must be read before the switch to 9600 below, or the saved value would be 9600.
            FwCommand._originalBaudRate = _networkDevice.RuntimeBaudRate;

            _networkDevice.BeginFirmwareMode();
            _networkDevice.DownloadRecord(recordId, byteValue);

            if (_networkDevice.RuntimeBaudRate != FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600))
            {
                _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600));
            }

            System.Threading.Thread.Sleep(waitTime);

        }

        protected virtual void _sendChangeBaudRate(eFwBaudRate bRate)
        {
            ushort recordId = 0xfdb0;
            byte[] byteValue = new byte[1];

            byteValue[0] = (byte)bRate;

            _networkDevice.DownloadRecord(recordId, byteValue);

            System.Threading.Thread.Sleep(200);
        }

    }
}
