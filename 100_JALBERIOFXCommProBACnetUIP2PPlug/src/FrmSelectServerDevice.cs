/*
 * Lists the given server controllers with images from FrmNetwork.ImageIndexOf and lets the user
 * pick one. The selection handler keeps ServerController in step with the selected item and
 * enables OK only while an item is selected. A double-click with a selection closes the dialog
 * with OK.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using JALBERIO.CommPro.UI.Device;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.P2P;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Lets the user pick one of several server devices.
    /// </summary>
    internal class FrmSelectServerDevice : Form
    {
        private ListView _lvServers;
        private Button _btnOK;
        private Button _btnCancel;

        private IP2PControllerInfo _serverController;

        public FrmSelectServerDevice(List<IP2PControllerInfo> serverControllers, ImageList imgList)
        {
            InitializeComponent();
            _lvServers.LargeImageList = imgList;
            foreach (IP2PControllerInfo controller in serverControllers)
            {
                bool isOnline = controller.NetworkStatus == NetworkStatus.Online;
                _lvServers.Items.Add(new ServerListViewItem(controller, FrmNetwork.ImageIndexOf(imgList, controller, isOnline), isOnline));
            }
            // OK stays disabled until an item is selected, so a freshly opened dialog has no
            // server to return.
            _btnOK.Enabled = false;
        }

        public IP2PControllerInfo ServerController
        {
            get { return _serverController; }
        }

        private void _lvServers_SelectedIndexChanged(object sender, EventArgs e)
        {
            // MultiSelect is off, so at most one item is selected. Deselecting sets the server
            // back to null and disables OK again.
            ServerListViewItem item = (_lvServers.SelectedItems.Count > 0) ? _lvServers.SelectedItems[0] as ServerListViewItem : null;
            _serverController = (item != null) ? item.ControllerInfo : null;
            _btnOK.Enabled = (_serverController != null);
        }

        private void _lvServers_DoubleClick(object sender, EventArgs e)
        {
            // Only an existing selection closes the dialog; a double-click with nothing selected
            // does nothing.
            if (_serverController != null)
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        private void InitializeComponent()
        {
            this._lvServers = new System.Windows.Forms.ListView();
            this._btnOK = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // _lvServers
            // 
            this._lvServers.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this._lvServers.HideSelection = false;
            this._lvServers.Location = new System.Drawing.Point(12, 12);
            this._lvServers.MultiSelect = false;
            this._lvServers.Name = "_lvServers";
            this._lvServers.Size = new System.Drawing.Size(360, 210);
            this._lvServers.TabIndex = 0;
            this._lvServers.SelectedIndexChanged += new System.EventHandler(this._lvServers_SelectedIndexChanged);
            this._lvServers.DoubleClick += new System.EventHandler(this._lvServers_DoubleClick);
            // 
            // _btnOK
            // 
            this._btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this._btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._btnOK.Location = new System.Drawing.Point(216, 232);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new System.Drawing.Size(75, 23);
            this._btnOK.TabIndex = 1;
            this._btnOK.Text = "OK";
            // 
            // _btnCancel
            // 
            this._btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(297, 232);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 2;
            this._btnCancel.Text = "Cancel";
            // 
            // FrmSelectServerDevice
            // 
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(384, 267);
            this.Controls.Add(this._lvServers);
            this.Controls.Add(this._btnOK);
            this.Controls.Add(this._btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmSelectServerDevice";
            this.ShowInTaskbar = false;
            this.Text = "Select Server Device";
            this.ResumeLayout(false);
        }
    }
}
