/*
 * Shows a dialog where the user picks a local Ethernet interface and a UDP port, then connects the
 * engine's connection manager to a BACnet router. The constructor fills the combo box from the
 * supplied interface list in list order, so a combo index is also an index into that list.
 * bScan_Click relies on that to hand the chosen interface to _openConnection, which checks it
 * against the router settings, pings the router and connects. The router settings object is shared
 * with ConnectionSettingForm through the Configure button and is applied to the engine when that
 * dialog returns OK. Callers read AbortSelected after the dialog closes to learn whether a
 * connection was made.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using JALBERIO.CommPro.Connection;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Session.Settings;
using JALBERIO.UI.UserControls;

namespace JALBERIO.FXCommProBacNet.UI.Application.Connection
{
    public class ConnectionForm : Form
    {
        private const int FORM_HEADER_IMAGE_HEIGHT = 75;
        private const int CONTROLS_HDISTANCE = 10;

        private BACnetResourcesManager _rsm;
        private IConnectionManager _iConnManager;
        private IEngineManager _engineManager;
        private NetworkInterfaceSettings _networkInterfaceSettings;
        private bool _abortSelected;
        /// <summary>
        /// Caller's interface list; entry i matches combo item i, and the selection handlers and
        /// bScan_Click index it with the combo's SelectedIndex.
        /// </summary>
        private IList<IEthernetNetworkInterface> _networkAdapterInfoList = null;
        private ToolTip _nicCmbTooTip;      

        private IContainer components = null;
        private Button bScan;
        private Label lbIPAddr;
        private GroupBox gbIPConnection;
        private RadioButton rbSingleAddress;
        private PanelEx GradientPanel1;
        private Button btCancel;
        private PictureBox pictureBox3;
        private PictureBox pictureBox2;
        private PictureBox pictureBox1;
        private Label lbUDPPort;
        private NumericBox _txtUDPPort;
        private TextBox _txtIpAddress;
        private Label lbNIC;
        private ComboBox _cmbNIC;
        private Label _lbRouterSetting;
        private Button _btnConfigure;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="engineManager"></param>
        /// <param name="list"></param>
        /// <param name="networkInterfaceSettings"></param>
        public ConnectionForm(IEngineManager engineManager, IList<IEthernetNetworkInterface> list, NetworkInterfaceSettings networkInterfaceSettings)
        {
            InitializeComponent();
            this.SuspendLayout();
            _rsm = BACnetResourcesManager.Instance();
            _engineManager = engineManager;
            _iConnManager = _engineManager.ConnectionManager;            
            _networkInterfaceSettings = networkInterfaceSettings;
            // Starts as true, so closing by Cancel, Escape or the title bar reports an abort; only
            // a successful connect in bScan_Click clears it.
            _abortSelected = true;           
            
            //Localize text 
            this.Text = _rsm.GetTextFromKey(eLocalization.KEY_CONNECTION);
            btCancel.Text = _rsm.GetTextFromKey(eLocalization.KEY_CANCEL);
            bScan.Text = _rsm.GetTextFromKey(eLocalization.KEY_CONNECT);
            gbIPConnection.Text = _rsm.GetTextFromKey(eLocalization.KEY_CONNECTION_IP);
            lbIPAddr.Text = _rsm.GetTextFromKey(eLocalization.KEY_IP_ADDRESS);
            lbUDPPort.Text = _rsm.GetTextFromKey(eLocalization.KEY_UDP_PORT);
            //Register event handler
            _nicCmbTooTip = new ToolTip();           
            // The tooltip shows the full selected name, which can be wider than the combo box.
            _cmbNIC.MouseHover += new EventHandler(_cmbNICMouseHover);

            // Initialize all network adapter list.
            _networkAdapterInfoList = list;
            // With an empty list the combo and connect button are disabled, and _SetDefaultValue
            // then only fills the port.
            if (_networkAdapterInfoList.Count > 0)
            {
                foreach (IEthernetNetworkInterface ethernetInterface in _networkAdapterInfoList)  
                {
                    //JALBERIO FX Programmer (v5.2) displays NIC as '[Radio108] Realtek RTL8139 Family PCI Fast Ethernet NIC' and we should display 'Realtek RTL8139 Family PCI Fast Ethernet NIC' in short.  
                    string nicName = ethernetInterface.Name;
                    // For a name like "[A] Name", IndexOf returns 2 and adding 2 gives 4, skipping
                    // the bracket and one following character, so Substring(4, length - 4) yields
                    // "Name". A "]" at index 0 is not trimmed because the test needs startIndex >
                    // 0.
                    int startIndex = ethernetInterface.Name.IndexOf(@"]");
                    if (startIndex > 0)
                    {
                        startIndex += 2;
                        int length = ethernetInterface.Name.Length - startIndex;
                        nicName = ethernetInterface.Name.Substring(startIndex, length);
                    }
                    // Adding in list order keeps each combo index aligned with
                    // _networkAdapterInfoList.
                    _cmbNIC.Items.Add(nicName);
                }   
            }
            else
            {
                _cmbNIC.Enabled = false;
                bScan.Enabled = false;
            }            
            // Runs after the combo is filled, because it selects item 0.
            _SetDefaultValue();

            this.ResumeLayout();
        }

        private void bScan_Click(object sender, EventArgs e)
        {
            bool connectStatus = false;
            int selectedIndex = _cmbNIC.SelectedIndex;
            // Rejects SelectedIndex -1, which means nothing is selected.
            if (selectedIndex >= 0 && selectedIndex < _networkAdapterInfoList.Count)
            {
                connectStatus = _openConnection(_networkAdapterInfoList[selectedIndex]);
                // bScan carries DialogResult.OK and would close the form; setting None on failure
                // keeps it open so the user can retry.
                _abortSelected = !connectStatus;
                if (!connectStatus)
                {
                    this.DialogResult = DialogResult.None;
                }
            }         
        }

        /// <summary>
        /// Configure BACnet Router IP and UDP, not related to Device.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _btnConfigure_Click(object sender, EventArgs e)
        {
            ConnectionSettingForm connectionSettingForm = new ConnectionSettingForm(_iConnManager, _networkInterfaceSettings);
            connectionSettingForm.Owner = this;
            DialogResult dr = connectionSettingForm.ShowDialog();
            if (dr == DialogResult.OK)
            {
                // Pushes the edited router settings to the engine only when the settings dialog
                // returns OK.
                _networkInterfaceSettings.Update(_engineManager);
            }
        }

        private void btCancel_Click(object sender, EventArgs e)
        {
            // The form itself is closed by btCancel's DialogResult.Cancel; this only marks the
            // result as aborted.
            this._closeForm();
        }

        private void _cmbNIC_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Only reads the IP when items exist; it relies on the index alignment with
            // _networkAdapterInfoList.
            if (_cmbNIC.Items.Count > 0) 
            {
                int selectedIdex = _cmbNIC.SelectedIndex;
                _txtIpAddress.Text = _networkAdapterInfoList[selectedIdex].IpAddress;
            }           
        }

        /// <summary>
        /// Get a value indicating whether clicked Cancel button of connection form or not
        /// </summary>
        /// <value>true if clicked Cancel button of connection form, otherwise false</value>
        public bool AbortSelected
        {
            get { return _abortSelected; }
        }

        private void _cmbNICMouseHover(object sender, EventArgs e)
        {
            // SelectedItem holds the trimmed name string added in the constructor, or null when
            // nothing is selected.
            _nicCmbTooTip.SetToolTip(this._cmbNIC, (string)this._cmbNIC.SelectedItem);
        }

        /// <summary>
        /// Also copies the current UDP port from the connection manager's parameters into the port
        /// box.
        /// </summary>
        private void _SetDefaultValue()
        {
            // Set first Network interface and IP address as default
            if(_cmbNIC.Items.Count > 0)
            {
                // Setting SelectedIndex raises _cmbNIC_SelectedIndexChanged, which already writes
                // the same IP that the next line sets.
                _cmbNIC.SelectedIndex = 0;
                _txtIpAddress.Text = _networkAdapterInfoList[0].IpAddress;
            }            

            // Set ConnectionParams default
            _txtUDPPort.Text = _iConnManager.ConnectionParams.UDPPort.ToString();
        }

        private bool _openConnection(IEthernetNetworkInterface netInfo)
        {
            bool connectStatus = false;
           
            //Check Sub-net compatibility
            bool[] result = new bool[2];
            // First check is the router IP against the chosen interface IP, as decided by
            // CheckSubNetCompatibility.
            result[0] = CommProUtility.CheckSubNetCompatibility(_networkInterfaceSettings.IPAddress, netInfo.IpAddress);
            int udpPort;
            // Second check requires the port text to parse and equal the router port. For example,
            // "47808" passes against a router port of 47808, while "abc" or "47809" fails.
            result[1] = int.TryParse(_txtUDPPort.Text, out udpPort) && udpPort == _networkInterfaceSettings.UDPPort;
            if (result[0] && result[1])
            {
                // Set ConenctionParams
                _iConnManager.ConnectionParams.IPAddress = netInfo.IpAddress;
                // Connection parameters are changed only when both checks pass, so a rejected
                // attempt leaves the previous values in place.
                _iConnManager.ConnectionParams.IPSubNet = netInfo.SubnetAddress;
                // The text already parsed in the TryParse check above, so this conversion gives
                // the same number.
                _iConnManager.ConnectionParams.UDPPort = Convert.ToInt32(_txtUDPPort.Text);

                // Connect to BACNet Network
                try
                {
                    // The router must answer a ping before Connect is tried; no reply gives a
                    // message box and a false result.
                    if (_iConnManager.Ping(_networkInterfaceSettings.IPAddress))
                    {
                        _iConnManager.Connect();
                        connectStatus = true;                        
                    }
                    else
                    {
                        string msg = "Router: " + _networkInterfaceSettings.IPAddress;
                        msg += " not found";
                        MessageBox.Show(msg, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        connectStatus = false;
                    }
                }
                catch (FxConnectionException ex)
                {
                    string msg = ex.Message;
                    // An FxConnectionException with an empty message falls back to its inner
                    // exception's message.
                    if (string.IsNullOrEmpty(ex.Message))
                    {
                        msg = ex.InnerException.Message;
                    }
                    MessageBox.Show("Connection Failed reason: " + msg, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    connectStatus = false;
                }                
            }
            else
            {
                // Only the first failing check is reported, with the subnet check taking priority
                // over the port check.
                if (!result[0])
                {
                    MessageBox.Show(@"IP address of selected Network interface is not compatible with router IP set up", @"Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
                else if (!result[1])
                {
                    MessageBox.Show(@"UDP Port number of selected Network interface is not compatible with router UDP Port number", @"Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
                connectStatus = false;
            }

            return connectStatus;
        }

        /// <summary>
        /// Only sets the abort flag; closing comes from the button's DialogResult.
        /// </summary>
        void _closeForm()
        {
            this._abortSelected = true;
        }

        /// <summary>
        /// Frees the designer component container before the base Form is disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout. bScan is the AcceptButton with DialogResult.OK, and btCancel is the
        /// CancelButton with DialogResult.Cancel; these settings are what close the dialog. The
        /// combo is a DropDownList, so only listed interfaces can be chosen, and the IP box is
        /// disabled, so the IP always comes from the selected interface.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ConnectionForm));
            this.rbSingleAddress = new RadioButton();
            this.bScan = new Button();
            this.GradientPanel1 = new PanelEx();
            this.pictureBox3 = new PictureBox();
            this.pictureBox2 = new PictureBox();
            this.pictureBox1 = new PictureBox();
            this.btCancel = new Button();
            this.gbIPConnection = new GroupBox();
            this._btnConfigure = new Button();
            this._lbRouterSetting = new Label();
            this.lbNIC = new Label();
            this._cmbNIC = new ComboBox();
            this.lbUDPPort = new Label();
            this._txtUDPPort = new NumericBox();
            this._txtIpAddress = new TextBox();
            this.lbIPAddr = new Label();
            this.GradientPanel1.SuspendLayout();
            ((ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.gbIPConnection.SuspendLayout();
            this.SuspendLayout();
            // 
            // rbSingleAddress
            // 
            this.rbSingleAddress.AutoSize = true;
            this.rbSingleAddress.BackColor = Color.Transparent;
            this.rbSingleAddress.Checked = true;
            this.rbSingleAddress.Location = new Point(16, 106);
            this.rbSingleAddress.Name = "rbSingleAddress";
            this.rbSingleAddress.Size = new Size(14, 13);
            this.rbSingleAddress.TabIndex = 12;
            this.rbSingleAddress.TabStop = true;
            this.rbSingleAddress.UseVisualStyleBackColor = false;
            // 
            // bScan
            // 
            this.bScan.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.bScan.DialogResult = DialogResult.OK;
            this.bScan.Location = new Point(566, 273);
            this.bScan.Name = "bScan";
            this.bScan.Size = new Size(70, 23);
            this.bScan.TabIndex = 0;
            this.bScan.TextImageRelation = TextImageRelation.ImageBeforeText;
            this.bScan.UseVisualStyleBackColor = true;
            this.bScan.Click += new EventHandler(this.bScan_Click);
            // 
            // GradientPanel1
            // 
            this.GradientPanel1.CanvasColor = SystemColors.Control;
            this.GradientPanel1.ColorSchemeStyle = eDotNetBarStyle.Office2007;
            this.GradientPanel1.Controls.Add(this.pictureBox3);
            this.GradientPanel1.Controls.Add(this.pictureBox2);
            this.GradientPanel1.Controls.Add(this.pictureBox1);
            this.GradientPanel1.Controls.Add(this.btCancel);
            this.GradientPanel1.Controls.Add(this.bScan);
            this.GradientPanel1.Controls.Add(this.rbSingleAddress);
            this.GradientPanel1.Controls.Add(this.gbIPConnection);
            this.GradientPanel1.Dock = DockStyle.Fill;
            this.GradientPanel1.Location = new Point(0, 0);
            this.GradientPanel1.Name = "GradientPanel1";
            this.GradientPanel1.Size = new Size(736, 317);
            this.GradientPanel1.Style.Alignment = StringAlignment.Center;
            this.GradientPanel1.Style.BackColor1.ColorSchemePart = eColorSchemePart.PanelBackground;
            this.GradientPanel1.Style.BackColor2.ColorSchemePart = eColorSchemePart.PanelBackground2;
            this.GradientPanel1.Style.BackgroundImagePosition = eBackgroundImagePosition.Tile;
            this.GradientPanel1.Style.ForeColor.ColorSchemePart = eColorSchemePart.PanelText;
            this.GradientPanel1.Style.GradientAngle = 90;
            this.GradientPanel1.TabIndex = 13;
            // 
            // pictureBox3
            // 
            this.pictureBox3.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.pictureBox3.Image = Properties.Resources._03_ToolName;
            this.pictureBox3.Location = new Point(445, 0);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new Size(289, 75);
            this.pictureBox3.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 16;
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.pictureBox2.Image = Properties.Resources._02_ResizableArea;
            this.pictureBox2.Location = new Point(181, 0);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new Size(270, 75);
            this.pictureBox2.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 15;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = Properties.Resources._01_Logo;
            this.pictureBox1.Location = new Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new Size(186, 75);
            this.pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 14;
            this.pictureBox1.TabStop = false;
            // 
            // btCancel
            // 
            this.btCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btCancel.DialogResult = DialogResult.Cancel;
            this.btCancel.Location = new Point(642, 273);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new Size(70, 23);
            this.btCancel.TabIndex = 13;
            this.btCancel.UseVisualStyleBackColor = true;
            this.btCancel.Click += new EventHandler(this.btCancel_Click);
            // 
            // gbIPConnection
            // 
            this.gbIPConnection.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.gbIPConnection.BackColor = Color.Transparent;
            this.gbIPConnection.Controls.Add(this._btnConfigure);
            this.gbIPConnection.Controls.Add(this._lbRouterSetting);
            this.gbIPConnection.Controls.Add(this.lbNIC);
            this.gbIPConnection.Controls.Add(this._cmbNIC);
            this.gbIPConnection.Controls.Add(this.lbUDPPort);
            this.gbIPConnection.Controls.Add(this._txtUDPPort);
            this.gbIPConnection.Controls.Add(this._txtIpAddress);
            this.gbIPConnection.Controls.Add(this.lbIPAddr);
            this.gbIPConnection.FlatStyle = FlatStyle.Popup;
            this.gbIPConnection.Location = new Point(36, 106);
            this.gbIPConnection.Name = "gbIPConnection";
            this.gbIPConnection.Size = new Size(676, 143);
            this.gbIPConnection.TabIndex = 11;
            this.gbIPConnection.TabStop = false;
            this.gbIPConnection.Text = "gb1";
            // 
            // _btnConfigure
            // 
            this._btnConfigure.Location = new Point(145, 75);
            this._btnConfigure.Name = "_btnConfigure";
            this._btnConfigure.Size = new Size(70, 23);
            this._btnConfigure.TabIndex = 14;
            this._btnConfigure.Text = "Configure";
            this._btnConfigure.UseVisualStyleBackColor = true;
            this._btnConfigure.Click += new EventHandler(this._btnConfigure_Click);
            // 
            // _lbRouterSetting
            // 
            this._lbRouterSetting.AutoSize = true;
            this._lbRouterSetting.Location = new Point(16, 80);
            this._lbRouterSetting.Name = "_lbRouterSetting";
            this._lbRouterSetting.Size = new Size(122, 13);
            this._lbRouterSetting.TabIndex = 13;
            this._lbRouterSetting.Text = "BACnet Router Settings:";
            // 
            // lbNIC
            // 
            this.lbNIC.AutoSize = true;
            this.lbNIC.Location = new Point(16, 34);
            this.lbNIC.Name = "lbNIC";
            this.lbNIC.Size = new Size(95, 13);
            this.lbNIC.TabIndex = 13;
            this.lbNIC.Text = "Network Interface:";
            // 
            // _cmbNIC
            // 
            this._cmbNIC.DropDownStyle = ComboBoxStyle.DropDownList;
            this._cmbNIC.FormattingEnabled = true;
            this._cmbNIC.Location = new Point(145, 30);
            this._cmbNIC.Name = "_cmbNIC";
            this._cmbNIC.Size = new Size(179, 21);
            this._cmbNIC.TabIndex = 12;
            this._cmbNIC.SelectedIndexChanged += new EventHandler(this._cmbNIC_SelectedIndexChanged);
            // 
            // lbUDPPort
            // 
            this.lbUDPPort.AutoSize = true;
            this.lbUDPPort.Location = new Point(496, 33);
            this.lbUDPPort.Name = "lbUDPPort";
            this.lbUDPPort.Size = new Size(52, 13);
            this.lbUDPPort.TabIndex = 11;
            this.lbUDPPort.Text = "UDP Port";
            // 
            // _txtUDPPort
            // 
            this._txtUDPPort.Location = new Point(554, 31);
            this._txtUDPPort.Name = "_txtUDPPort";
            this._txtUDPPort.Size = new Size(70, 20);
            this._txtUDPPort.TabIndex = 9;
            // 
            // _txtIpAddress
            // 
            this._txtIpAddress.Enabled = false;
            this._txtIpAddress.Location = new Point(394, 31);
            this._txtIpAddress.Name = "_txtIpAddress";
            this._txtIpAddress.Size = new Size(96, 20);
            this._txtIpAddress.TabIndex = 7;
            // 
            // lbIPAddr
            // 
            this.lbIPAddr.AutoSize = true;
            this.lbIPAddr.Location = new Point(330, 33);
            this.lbIPAddr.Name = "lbIPAddr";
            this.lbIPAddr.Size = new Size(58, 13);
            this.lbIPAddr.TabIndex = 6;
            this.lbIPAddr.Text = "IP Address";
            // 
            // ConnectionForm
            // 
            this.AcceptButton = this.bScan;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelButton = this.btCancel;
            this.ClientSize = new Size(736, 317);
            this.Controls.Add(this.GradientPanel1);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ConnectionForm";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.GradientPanel1.ResumeLayout(false);
            this.GradientPanel1.PerformLayout();
            ((ISupportInitialize)(this.pictureBox3)).EndInit();
            ((ISupportInitialize)(this.pictureBox2)).EndInit();
            ((ISupportInitialize)(this.pictureBox1)).EndInit();
            this.gbIPConnection.ResumeLayout(false);
            this.gbIPConnection.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
