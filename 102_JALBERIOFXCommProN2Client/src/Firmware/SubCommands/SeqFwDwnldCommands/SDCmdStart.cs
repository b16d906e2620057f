using System;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.SeqFwDwnldCommands
{
    /// <summary>
    /// First step: identify the device, then check that it supports sequential firmware download.
    /// </summary>
    public class SDCmdStart : FwCommand
    {
        private const UInt16 READ_CONFIGURATION_RECORD_ID = 0xFFF7;
        protected Int32 _waitTime;
        public SDCmdStart(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback, IN2NetworkDevice networkDevice, Int32 waitTime)
            : base(pctCallBack, opCallback, networkDevice, "StartCommand")
        {
            _waitTime = waitTime;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingStart;
        }

        public override Boolean Execute()
        {
            Boolean retVal = false;

            _opCallback(eFirmwareDownloadingResult.ExecutingStart);

            _sendCommands(_waitTime);

            return retVal;
        }

        protected virtual void _sendCommands(Int32 waitTime)
        {
            #region identification of the device
            // sending the identificarion command on the network in Broadcast  (@ always 255 255) 
            // and wait the answer and detect how many devices are connected on the network.
            // how many devices answering is the details.
            int networkAddress;
            this._networkDevice.IdentifyDevice(out networkAddress, _networkDevice.GetTimeout());
            #endregion

            #region identification of a sequential download device
            // upload record 0xFFF7 to detect which functionality 
            // of Sequential Download is supported by the cycle pack.
            UInt16 recordId = READ_CONFIGURATION_RECORD_ID;

            byte[] data = this._networkDevice.UploadRecord(recordId);
            // The first two bytes of the configuration record are the service mask, most significant
            // byte first (as N2NetworkDevice.SupportedOperation reads it).
            bool supported = Utils.IsServiceSupported((UInt16)((data[0] << 8) | data[1]), eServicesList.SeqFwDownload);

            // If the service is unsupported, the step throws before the later steps can run.
            if (!supported)
            {
                throw new FxFwException(eFxFwExceptionType.GenericError);
            }
            #endregion

            // Waits the settle time after the check passes.
            Thread.Sleep(waitTime);
        }
    }
}
