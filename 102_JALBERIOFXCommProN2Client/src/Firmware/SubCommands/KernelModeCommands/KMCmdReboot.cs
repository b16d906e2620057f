/*
 * Finishes a kernel-mode session. Execute waits the given time, then puts the runtime rate back to
 * the FwCommand._originalBaudRate saved by KMCmdStart. It identifies the device, writes back the
 * family and customer IDs that the start command read, and pauses 100 ms. Execute returns false.
 */
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Threading;
using System.IO.Ports;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.KernelModeCommands
{
    public class KMCmdReboot:FwCommand
    {
        private int _waitTime;

        public KMCmdReboot(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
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

            // per reset lasciamo la velocita di COM del device invariata
            _networkDevice.ChangeRuntimeBaudRate(FwCommand._originalBaudRate);

            int deviceType = 0;
            // Unlike in KMCmdDownloadKernel, a failure to identify here is not caught and reaches
            // the caller.
            _networkDevice.IdentifyDevice(out deviceType, _networkDevice.GetTimeout());

            // This needs a start command to have filled FwCommand._familyID and _customerID
            // earlier in the sequence.
            _writeDeviceInfo(FwCommand._familyID, FwCommand._customerID);
           
            // wait for 100 millis
            System.Threading.Thread.Sleep(100);
            
            return doBroadcast;
        }
    }
}
