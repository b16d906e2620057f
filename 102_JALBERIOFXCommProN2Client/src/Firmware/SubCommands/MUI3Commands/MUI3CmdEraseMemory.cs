/*
 * Prepares an MUI3 device for a new image. Execute identifies the device, calls BeginDownloadFw
 * and waits _waitTime. It then asks the device to move to the requested baud rate and switches the
 * runtime rate to match. Last come an erase request and a blank-check request, both for memory
 * type 0xFF, each followed by the shared _kWaitTime pause. Execute returns true.
 */
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.MUI3Commands
{
    public class MUI3CmdEraseMemory:FwCommand
    {
        private eFwBaudRate _newBaudRate;
        private int _waitTime;

        public MUI3CmdEraseMemory(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice, int waitTime, eFwBaudRate newBaudRate) : base(pctCallBack, opCallback, networkDevice,"EraseMemoryCommand")
        {
            _waitTime = waitTime;
            _newBaudRate = newBaudRate;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingErase;
        }

        public override bool Execute()
        {
            bool doBroadcast = true;

            _opCallback(eFirmwareDownloadingResult.ExecutingErase);

            int deviceType = 0;
            _networkDevice.IdentifyDevice(out deviceType, _networkDevice.GetTimeout());
            _networkDevice.BeginDownloadFw();

            System.Threading.Thread.Sleep(_waitTime);

            // The 0xfdb0 request is sent at the current rate; the runtime rate changes only
            // afterwards, so the erase and blank check go out at _newBaudRate.
            _sendChangeBaudRate();

            _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(_newBaudRate));

            // The same memory-type byte is used for both the erase (0xfdff) and the blank check
            // (0xfdfe).
            byte memoryType = 0xFF;

            _sendEraseFlash(memoryType);
            _sendBlankCheckFlash(memoryType);

            return doBroadcast;
        }

        protected virtual void _sendChangeBaudRate()
        {
            ushort recordId = 0xfdb0;
            byte[] byteValue = new byte[1];

            // The payload is the eFwBaudRate value as a byte, not the speed in baud.
            byteValue[0] = (byte)_newBaudRate;

            _networkDevice.DownloadRecord(recordId, byteValue);

            // wait for 200 millis
            System.Threading.Thread.Sleep(FwCommand._kWaitTime);
        }

        protected virtual void _sendEraseFlash(byte memoryType)
        {
            ushort recordId;
            byte[] byteValue = new byte[1];

            recordId = 0xfdff;
            byteValue[0] = memoryType;

            _networkDevice.DownloadRecord(recordId, byteValue);

            // wait for 200 millis
            System.Threading.Thread.Sleep(FwCommand._kWaitTime);
        }

        protected virtual void _sendBlankCheckFlash(byte memoryType)
        {
            ushort recordId;
            byte[] byteValue = new byte[1];

            recordId = 0xfdfe;
            byteValue[0] = memoryType;

            _networkDevice.DownloadRecord(recordId, byteValue);

            // wait for 200 millis
            System.Threading.Thread.Sleep(FwCommand._kWaitTime);
        }

    }
}
