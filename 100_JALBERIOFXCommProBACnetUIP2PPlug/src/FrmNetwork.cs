/*
 * Lists as checkable items the network controllers that are not already in the server list, each
 * with an image chosen by family and online state. A controller counts as already listed when a
 * ServerListViewItem's ControllerInfo Equals it; other item types are ignored. Pressing OK copies
 * the checked controllers into ControllerInfos, which the caller reads after the dialog returns.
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
    /// The controllers of the network that are not yet server devices; the checked ones are
    /// returned in ControllerInfos.
    /// </summary>
    internal class FrmNetwork : Form
    {
        private ListView _lvNetwork;
        private Button _btnOK;
        private Button _btnCancel;

        /// <summary>
        /// Stays empty until OK is pressed, and the OK handler rebuilds it from scratch, so closing
        /// with Cancel returns an empty list.
        /// </summary>
        private List<IP2PControllerInfo> _controllerInfos = new List<IP2PControllerInfo>();

        public FrmNetwork(List<IP2PControllerInfo> networkControllers, ListView.ListViewItemCollection serverItems, ImageList imgList)
        {
            InitializeComponent();
            _lvNetwork.LargeImageList = imgList;
            foreach (IP2PControllerInfo controller in networkControllers)
            {
                bool isServer = false;
                // A linear scan: n controllers checked against m server items cost up to n × m
                // Equals calls.
                foreach (ListViewItem item in serverItems)
                {
                    ServerListViewItem serverItem = item as ServerListViewItem;
                    if (serverItem != null && serverItem.ControllerInfo.Equals(controller))
                    {
                        isServer = true;
                        break;
                    }
                }
                if (isServer)
                    continue;

                // Any status other than Online is shown as offline.
                bool isOnline = controller.NetworkStatus == NetworkStatus.Online;
                _lvNetwork.Items.Add(new ServerListViewItem(controller, ImageIndexOf(imgList, controller, isOnline), isOnline));
            }
        }

        public List<IP2PControllerInfo> ControllerInfos
        {
            get { return _controllerInfos; }
        }

        /// <summary>
        /// Index of the controller's image: the family id (UInt16.MaxValue for a third-party
        /// device) followed by the state, as the server list builds it.
        /// </summary>
        internal static int ImageIndexOf(ImageList imgList, IP2PControllerInfo controller, bool online)
        {
            if (imgList == null)
                return -1;
            // Key example: an online FX controller with family id 12 looks up "12eRunning"; a
            // non-FX controller uses "65535" in place of a family id. IndexOfKey returns -1 when
            // no image has that key, the same result as a null image list.
            string id = controller.IsFx ? controller.FamilyID.ToString() : UInt16.MaxValue.ToString();
            return imgList.Images.IndexOfKey(id + (online ? eDevicesStates.eRunning : eDevicesStates.eOffLine).ToString());
        }

        private void _btnOK_Click(object sender, EventArgs e)
        {
            _controllerInfos.Clear();
            foreach (ListViewItem item in _lvNetwork.CheckedItems)
            {
                // The cast holds because the constructor adds only ServerListViewItem entries to
                // this list.
                _controllerInfos.Add(((ServerListViewItem)item).ControllerInfo);
            }
        }

        private void InitializeComponent()
        {
            this._lvNetwork = new System.Windows.Forms.ListView();
            this._btnOK = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // _lvNetwork
            // 
            this._lvNetwork.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this._lvNetwork.CheckBoxes = true;
            this._lvNetwork.Location = new System.Drawing.Point(12, 12);
            this._lvNetwork.Name = "_lvNetwork";
            this._lvNetwork.Size = new System.Drawing.Size(420, 250);
            this._lvNetwork.TabIndex = 0;
            // 
            // _btnOK
            // 
            this._btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this._btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._btnOK.Location = new System.Drawing.Point(276, 272);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new System.Drawing.Size(75, 23);
            this._btnOK.TabIndex = 1;
            this._btnOK.Text = "OK";
            this._btnOK.Click += new System.EventHandler(this._btnOK_Click);
            // 
            // _btnCancel
            // 
            this._btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(357, 272);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 2;
            this._btnCancel.Text = "Cancel";
            // 
            // FrmNetwork
            // 
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(444, 307);
            this.Controls.Add(this._lvNetwork);
            this.Controls.Add(this._btnOK);
            this.Controls.Add(this._btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmNetwork";
            this.ShowInTaskbar = false;
            this.Text = "Add Server Devices";
            this.ResumeLayout(false);
        }
    }
}
