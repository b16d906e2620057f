using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.KernelModeCommands
{
    /// <summary>
    /// comando di start richiesto da FXCommPro 4.5 e precedenti
    /// </summary>
    public class KMCmdStartSpecial:FwCommand
    {
        private int _waitTime;

        /// <summary>
        /// costruttore utilizzato da FXCommPro 4.5 e precedenti
        /// gestisce il cambio della velocità di COM
        /// </summary>
        /// <param name="pctCallBack"></param>
        /// <param name="opCallback"></param>
        /// <param name="networkDevice"></param>
        /// <param name="waitTime"></param>
        public KMCmdStartSpecial(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice, int waitTime)
            : base(pctCallBack, opCallback, networkDevice, "StartFwUpgradeExternModeCommand")
        {
            _waitTime = waitTime;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingStart;
        }

        /// <summary>
        /// Returns false, so no broadcast happens after this step.
        /// </summary>
        public override bool Execute()
        {
            bool doBroadcast = false;

            _opCallback(eFirmwareDownloadingResult.ExecutingStart);

            _sendTestMode(_waitTime);

            return doBroadcast;
        }

        /// <summary>
        /// COMANDO ORIGINALE
        /// INVIA IL COMANDO DI START SPECIALE
        /// AVVIA LA TEST MODE
        /// LO STESSO COMANDO NEL'VERSIONE 4.2 AVVIAVA LA TEST MODE
        /// AL SUO RITORNO PORTA A 9600 BAUD LA VEL DI COM
        /// </summary>
        /// <param name="waitTime"></param>
        protected virtual void _sendTestMode(int waitTime)
        {
            // The payload stays at its default 0, which is the special start.
            ushort recordId = 0xE000;
            byte[] byteValue = new byte[1];

            // devo prelevare il customerID...
            _readDeviceInfo(out FwCommand._familyID, out FwCommand._customerID);
            FwCommand._oldFX15 = false;

            FwCommand._originalBaudRate = _networkDevice.RuntimeBaudRate;
            _networkDevice.BeginFirmwareMode();
            _networkDevice.DownloadRecord(recordId, byteValue);

            // After the start record the device is assumed to be at 9600, so the host follows it
            // there.
            if (_networkDevice.RuntimeBaudRate != FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600))
            {
                _networkDevice.ChangeRuntimeBaudRate(FwUtils.FwGetBaudRateSpeed(eFwBaudRate.e9600));
            }

            System.Threading.Thread.Sleep(waitTime);
        }
       
        /// <summary>
        /// The payload is the enum value cast to a byte.
        /// </summary>
        protected virtual void _sendChangeBaudRate(eFwBaudRate bRate)
        {
            ushort recordId = 0xfdb0;
            byte[] byteValue = new byte[1];

            byteValue[0] = (byte)bRate;

            _networkDevice.DownloadRecord(recordId, byteValue);

            // wait for 200 millis
            System.Threading.Thread.Sleep(FwCommand._kWaitTime);
        }
    }
}
