/*
 * Copies the router address, UDP port and network number from a NetworkInterfaceSettings object
 * into the controls, and writes them back into that same object only when OK passes validation.
 * Cancel leaves the object as it was.
 */
using System;
using System.Net;
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FXCommProBacNet.UI.Application.Session.Settings;

namespace JALBERIO.FXCommProBacNet.UI.Application.Connection
{
    /// <summary>
    /// Edits the BACnet router's IP address, its UDP port and the BACnet network number. The
    /// settings are changed only on OK; the caller then pushes them to the engine.
    /// </summary>
    public class ConnectionSettingForm : Form
    {
        private IConnectionManager _connectionManager;
        private NetworkInterfaceSettings _settings;

        private Label _lblRouterIP;
        private TextBox _txtRouterIP;
        private Label _lblUDPPort;
        private JALBERIO.UI.Controls.NumericUpDown _nudUDPPort;
        private Label _lblNetworkNumber;
        private JALBERIO.UI.Controls.NumericUpDown _nudNetworkNumber;
        private Button _btnOK;
        private Button _btnCancel;

        public ConnectionSettingForm(IConnectionManager connectionManager, NetworkInterfaceSettings settings)
        {
            InitializeComponent();
            _connectionManager = connectionManager;
            _settings = settings;

            _txtRouterIP.Text = _settings.IPAddress;
            // Stored values are clamped into each control's range before display; for example, a
            // stored network number of 0 is shown as 1, the control's minimum.
            _nudUDPPort.Value = Math.Max(_nudUDPPort.Minimum, Math.Min(_nudUDPPort.Maximum, _settings.UDPPort));
            _nudNetworkNumber.Value = Math.Max(_nudNetworkNumber.Minimum, Math.Min(_nudNetworkNumber.Maximum, _settings.NetworkNumber));
        }

        private void _btnOK_Click(object sender, EventArgs e)
        {
            IPAddress address;
            if (!IPAddress.TryParse(_txtRouterIP.Text.Trim(), out address))
            {
                MessageBox.Show(this, "Invalid IP address.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                // The OK button's DialogResult would otherwise close the dialog; None keeps it
                // open and leaves the settings unchanged.
                this.DialogResult = DialogResult.None;
                return;
            }
            // The address is stored in the form IPAddress.ToString produces, not as the user typed
            // it.
            _settings.IPAddress = address.ToString();
            _settings.UDPPort = (int)_nudUDPPort.Value;
            _settings.NetworkNumber = (int)_nudNetworkNumber.Value;
        }

        private void InitializeComponent()
        {
            this._lblRouterIP = new System.Windows.Forms.Label();
            this._txtRouterIP = new System.Windows.Forms.TextBox();
            this._lblUDPPort = new System.Windows.Forms.Label();
            this._nudUDPPort = new JALBERIO.UI.Controls.NumericUpDown();
            this._lblNetworkNumber = new System.Windows.Forms.Label();
            this._nudNetworkNumber = new JALBERIO.UI.Controls.NumericUpDown();
            this._btnOK = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this._nudUDPPort)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._nudNetworkNumber)).BeginInit();
            this.SuspendLayout();
            // 
            // _lblRouterIP
            // 
            this._lblRouterIP.AutoSize = true;
            this._lblRouterIP.Location = new System.Drawing.Point(12, 16);
            this._lblRouterIP.Name = "_lblRouterIP";
            this._lblRouterIP.Text = "BACnet router IP address:";
            // 
            // _txtRouterIP
            // 
            this._txtRouterIP.Location = new System.Drawing.Point(170, 13);
            this._txtRouterIP.Name = "_txtRouterIP";
            this._txtRouterIP.Size = new System.Drawing.Size(120, 20);
            this._txtRouterIP.TabIndex = 0;
            // 
            // _lblUDPPort
            // 
            this._lblUDPPort.AutoSize = true;
            this._lblUDPPort.Location = new System.Drawing.Point(12, 44);
            this._lblUDPPort.Name = "_lblUDPPort";
            this._lblUDPPort.Text = "UDP port:";
            // 
            // _nudUDPPort
            // 
            this._nudUDPPort.Location = new System.Drawing.Point(170, 42);
            this._nudUDPPort.Maximum = new decimal(new int[] { 65535, 0, 0, 0 });
            this._nudUDPPort.Name = "_nudUDPPort";
            this._nudUDPPort.Size = new System.Drawing.Size(120, 20);
            this._nudUDPPort.TabIndex = 1;
            // 
            // _lblNetworkNumber
            // 
            this._lblNetworkNumber.AutoSize = true;
            this._lblNetworkNumber.Location = new System.Drawing.Point(12, 72);
            this._lblNetworkNumber.Name = "_lblNetworkNumber";
            this._lblNetworkNumber.Text = "Network number:";
            // 
            // _nudNetworkNumber
            // 
            this._nudNetworkNumber.Location = new System.Drawing.Point(170, 70);
            this._nudNetworkNumber.Maximum = new decimal(new int[] { 65534, 0, 0, 0 });
            this._nudNetworkNumber.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this._nudNetworkNumber.Name = "_nudNetworkNumber";
            this._nudNetworkNumber.Size = new System.Drawing.Size(120, 20);
            this._nudNetworkNumber.TabIndex = 2;
            this._nudNetworkNumber.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // 
            // _btnOK
            // 
            this._btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._btnOK.Location = new System.Drawing.Point(134, 106);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new System.Drawing.Size(75, 23);
            this._btnOK.TabIndex = 3;
            this._btnOK.Text = "OK";
            this._btnOK.Click += new System.EventHandler(this._btnOK_Click);
            // 
            // _btnCancel
            // 
            this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(215, 106);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 4;
            this._btnCancel.Text = "Cancel";
            // 
            // ConnectionSettingForm
            // 
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(304, 141);
            this.Controls.Add(this._lblRouterIP);
            this.Controls.Add(this._txtRouterIP);
            this.Controls.Add(this._lblUDPPort);
            this.Controls.Add(this._nudUDPPort);
            this.Controls.Add(this._lblNetworkNumber);
            this.Controls.Add(this._nudNetworkNumber);
            this.Controls.Add(this._btnOK);
            this.Controls.Add(this._btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ConnectionSettingForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Connection Settings";
            ((System.ComponentModel.ISupportInitialize)(this._nudUDPPort)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._nudNetworkNumber)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
