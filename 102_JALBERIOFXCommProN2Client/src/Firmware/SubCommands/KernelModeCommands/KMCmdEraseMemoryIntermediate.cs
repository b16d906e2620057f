/*
 * Erases the device flash after bringing the link to the rate a start command saved in
 * FwCommand._originalBaudRate. When that rate is not 9600, Execute drops to 9600 and sends
 * change-rate record 0xfdb0 carrying the saved rate as an eFwBaudRate byte. It then raises the
 * runtime rate to the saved speed. Finally _sendEraseFlash sends record 0xfdff with no payload and
 * waits _kWaitTime. Execute returns true.
 */
using System;
namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.KernelModeCommands
{
    public class KMCmdEraseMemoryIntermediate : FwCommand
    {
        public KMCmdEraseMemoryIntermediate(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            JALBERIO.FXCommProN2.Server.Interfaces.IN2NetworkDevice networkDevice)
            : base(pctCallBack, opCallback, networkDevice, "EraseMemoryCommand")
        {
        }
        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingErase;
        }

        public override bool Execute()
        {
            bool doBroadcast = true;

            _opCallback(eFirmwareDownloadingResult.ExecutingErase);

            if (FwCommand._originalBaudRate != FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600))
            {
                // Order matters: the 0xfdb0 request goes out at 9600, and only after its wait does
                // the runtime rate move to the saved speed.
                _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600));
                _sendChangeBaudRate(FwUtils.FwGetBaudRateEnum(FwCommand._originalBaudRate));
                _networkDevice.ChangeRuntimeBaudRate(FwCommand._originalBaudRate);
            }

            try
            {
                _sendEraseFlash();
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return doBroadcast;
        }

        protected virtual void _sendChangeBaudRate(eFwBaudRate bRate)
        {
            ushort recordId = 0xfdb0;
            byte[] byteValue = new byte[1];

            // The payload is the enum's numeric value cast to a byte, not the speed in baud.
            byteValue[0] = (byte)bRate;

            _networkDevice.DownloadRecord(recordId, byteValue);

            // wait for 200 millis
            System.Threading.Thread.Sleep(FwCommand._kWaitTime);
        }

        protected virtual void _sendEraseFlash()
        {
            ushort recordId;
            byte[] byteValue = new byte[0];

            recordId = 0xfdff;

            _networkDevice.DownloadRecord(recordId, byteValue);

            // wait for 200 millis
            System.Threading.Thread.Sleep(FwCommand._kWaitTime);

        }

    }
}
