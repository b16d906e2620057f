/*
 * Erases the device flash. Execute first switches the connection's runtime rate to the speed of
 * the eFwBaudRate given at construction. It then calls _sendEraseFlash, which sends record 0xffdf
 * with an empty payload and waits the shared _kWaitTime. Execute returns true.
 */
using System;
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.KernelModeCommands
{
    public class KMCmdEraseMemory:FwCommand
    {
        private eFwBaudRate _comPortBaudRate;
        public KMCmdEraseMemory(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice, eFwBaudRate comPortBaudRate) : base(pctCallBack, opCallback, networkDevice,"EraseMemoryCommand")
        {
            _comPortBaudRate = comPortBaudRate;
        }
        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingErase;
        }

        public override bool Execute()
        {
            bool doBroadcast = true;

            _opCallback(eFirmwareDownloadingResult.ExecutingErase);

            // The rate switch comes before the erase, so the erase request goes out at the new
            // speed.
            _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(_comPortBaudRate));

            try
            {
                _sendEraseFlash();
            }
            catch (Exception ex)
            {
                // Any failure of the erase request is passed on to the caller.
                throw ex;
            }

            return doBroadcast;
        }
        
        protected virtual void _sendEraseFlash()
        {
            ushort recordId;
            byte[] byteValue = new byte[0];

            recordId = 0xffdf;

            _networkDevice.DownloadRecord(recordId, byteValue);

            // wait for 200 millis
            System.Threading.Thread.Sleep(FwCommand._kWaitTime);

        }
        
    }
}
