/*
 * Runs a two-step wizard that opens the pass-through sub-net of one FX master and then lets the
 * user pick which of the master's reported devices to add. Next first asks the client to open the
 * sub-net and subscribes to the client's result event. The matching OpenSubNet answer, or a
 * refused request, ends step 1 through _openEnded. On success, _openEnded fills the list from the
 * master's DeviceInfos, and the next Next hands every address with its check state to
 * AddSubNetDevice. The _opening and _opened flags decide which step Next runs, whether the handler
 * is still subscribed and whether closing must close the sub-net again.
 */
using System;
using System.Collections.Generic;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Sub-net (pass-through) wizard of an FX master: the first step opens the sub-net, the second
    /// lists the devices the master reports behind it; the checked ones are added, the others are
    /// disconnected. Result tells MainUI how it ended.
    /// </summary>
    public partial class frmPassthruWizard : Form
    {
        /// <summary>
        /// Wraps one reported device so the checked list box shows it as "address - device type
        /// (connection type)" and step 2 can read its Address back.
        /// </summary>
        private class DeviceInfoItem
        {
            public IPassthruDeviceInfo Info;
            public override string ToString()
            {
                return Info.Address.ToString() + " - " + Info.DeviceType.ToString() + " (" + Info.ConnectionType.ToString() + ")";
            }
        }

        private IN2Client _client;
        private ResourceManager _rsM;
        private IFxMasterDevice _master;
        private IN2NetworkInterface _networkInterface;
        private SettingsCallback _settingsChanged;
        /// <summary>
        /// Starts as Cancelled, so Cancel or the title-bar close reports Cancelled unless step 1
        /// failed (Failed) or Finish ran (OK).
        /// </summary>
        private eResult _result = eResult.Cancelled;
        /// <summary>
        /// True only from the OpenSubNet request until its answer, which is the span during which
        /// the result handler is subscribed.
        /// </summary>
        private bool _opening;
        /// <summary>
        /// Once set, Next runs step 2, and closing without an OK result closes the sub-net again.
        /// </summary>
        private bool _opened;

        public frmPassthruWizard(ref IN2Client client, ResourceManager rsM, IFxMasterDevice master, IN2NetworkInterface networkInterface, SettingsCallback settingsChanged)
        {
            InitializeComponent();
            _client = client;
            _rsM = rsM;
            _master = master;
            _networkInterface = networkInterface;
            _settingsChanged = settingsChanged;
            Utils.SetFormTextFromResx(_rsM, this);
            Utils.SetFormControlTextFromResx(_rsM, this, this.chkPhysical);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btNext);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btCancel);
            this.lblStatus.Text = Utils.GetFormConstFromResx(_rsM, this, "OPEN_SUBNET");
            // Stays disabled until the sub-net is open and the list holds the master's devices.
            this.clbSubNetDevices.Enabled = false;
        }

        public eResult Result
        {
            get { return _result; }
        }

        private void btNext_Click(object sender, EventArgs e)
        {
            if (!_opened)
            {
                // Step 1: open the sub-net; the answer comes back through the client's result event.
                _client.OperationResultEvent += new OperationResultHandler(_client_OperationResultEvent);
                _opening = true;
                this.btNext.Enabled = false;
                this.chkPhysical.Enabled = false;
                this.lblStatus.Text = Utils.GetFormConstFromResx(_rsM, this, "OPENING");
                // A false return means the request was not accepted and no result event will
                // follow, so step 1 ends at once as a failure and the form closes with Failed.
                if (!_client.OpenSubNet(_master, this.chkPhysical.Checked))
                    _openEnded(false);
                return;
            }

            // Step 2: add the checked devices, disconnect the others.
            List<KeyValuePair<int, bool>> addresses = new List<KeyValuePair<int, bool>>();
            for (int i = 0; i < this.clbSubNetDevices.Items.Count; i++)
            {
                DeviceInfoItem item = (DeviceInfoItem)this.clbSubNetDevices.Items[i];
                // Every listed address is sent, paired with its check state, so unchecked devices
                // reach the client too instead of being left out.
                addresses.Add(new KeyValuePair<int, bool>(item.Info.Address, this.clbSubNetDevices.GetItemChecked(i)));
            }
            _client.AddSubNetDevice(_master, addresses, _networkInterface);
            if (_settingsChanged != null)
                _settingsChanged(true);
            // Set before Close so FormClosing sees OK and leaves the newly opened sub-net open.
            _result = eResult.OK;
            this.Close();
        }

        private void _client_OperationResultEvent(object sender, WorkerEventArgs wea)
        {
            // Events of other procedures, and any that come after _opening was cleared, are
            // ignored.
            if (_opening && wea.ProcedureType == ProcedureType.OpenSubNet)
                _openEnded(wea.Result == ProcedureResult.Success);
        }

        private void _openEnded(bool success)
        {
            _opening = false;
            // Removing a new delegate over the same method and instance drops the earlier
            // subscription, because delegates compare by target and method.
            _client.OperationResultEvent -= new OperationResultHandler(_client_OperationResultEvent);
            if (!success)
            {
                _result = eResult.Failed;
                this.Close();
                return;
            }
            _opened = true;
            foreach (IPassthruDeviceInfo info in _master.DeviceInfos)
            {
                DeviceInfoItem item = new DeviceInfoItem();
                item.Info = info;
                // A device starts checked only when it is attached and not in collision, e.g. an
                // attached device in collision starts unchecked.
                this.clbSubNetDevices.Items.Add(item, info.IsAttached && !info.IsInCollision);
            }
            this.lblStatus.Text = Utils.GetFormConstFromResx(_rsM, this, "SELECT_DEVICES");
            this.clbSubNetDevices.Enabled = true;
            this.btNext.Text = Utils.GetFormConstFromResx(_rsM, this, "FINISH");
            this.btNext.Enabled = true;
        }

        private void btCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void frmPassthruWizard_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Closing while still waiting drops the handler, so a later OpenSubNet answer does not
            // reach the closed form.
            if (_opening)
                _client.OperationResultEvent -= new OperationResultHandler(_client_OperationResultEvent);
            // An opened sub-net that was not finished with OK, e.g. after Cancel, is closed again.
            if (_opened && _result != eResult.OK)
                _client.CloseSubNet(_master, false);
        }
    }
}
