using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.KernelModeCommands
{
    /// <summary>
    /// comando di start richiesto da FXCommPro 4.4 e precedenti
    /// </summary>
    public class KMCmdStart:FwCommand
    {
        private int _waitTime;

        /// <summary>
        /// costruttore utilizzato da FXCommPro 4.4 e precedenti
        /// eliminano le operazioni di modifica della velocità
        /// </summary>
        /// <param name="pctCallBack"></param>
        /// <param name="opCallback"></param>
        /// <param name="networkDevice"></param>
        /// <param name="waitTime"></param>
        public KMCmdStart(FxFwDownloadDelegatePercent pctCallBack, FxFwDownloadDelegateStatus opCallback,
            IN2NetworkDevice networkDevice, int waitTime) : base(pctCallBack, opCallback, networkDevice, "StartFwUpgradeExternModeCommand")
        {
            _waitTime = waitTime;
        }

        public override eFirmwareDownloadingResult ResultType()
        {
            return eFirmwareDownloadingResult.ExecutingStart;
        }

        /// <summary>
        /// The order matters: the IDs and the original speed are captured into the shared static
        /// fields before the start record. Later steps such as the reboot rely on them.
        /// </summary>
        public override bool Execute()
        {
            bool doBroadcast = false;

            // devo prelevare il customerID...
            _readDeviceInfo(out FwCommand._familyID, out FwCommand._customerID);
            FwCommand._oldFX15 = false;

            // This saves the current speed so the erase and reboot steps can restore it.
            FwCommand._originalBaudRate = _networkDevice.RuntimeBaudRate;

            _opCallback(eFirmwareDownloadingResult.ExecutingStart);
            _sendTestMode(_waitTime);

            return doBroadcast;
        }

        /// <summary>
        /// COMANDO SOSTITUTO DI QUELLO PER BEGIN TEST MODE
        /// INVIA IL COMANDO DI START (NON PIU' SPECIALE)
        /// NELLE VERSIONI PRECEDENTI (FINO A 4.4) IL COMANDO AVVIAVA LA TEST MODE
        /// </summary>
        /// <param name="waitTime"></param>
        protected virtual void _sendTestMode(int waitTime)
        {
            // The payload value 1 separates this start command from the special one, which sends
            // 0.
            ushort recordId = 0xE000;
            byte[] byteValue = new byte[1];
            byteValue[0] = 1;

            _networkDevice.DownloadRecord(recordId, byteValue);

            // This wait lets the device enter the new mode before the next step.
            System.Threading.Thread.Sleep(waitTime);
        }
    }
}
