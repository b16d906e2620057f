/*
 * Modal dialog where the user picks a BACnet address range to scan, either master addresses only
 * or masters together with slaves, and reads the choice back through ScanType, StartAddress and
 * StopAddress. The constructor localizes every caption through the resource manager, fills the
 * router and network combos from the network parameters, and repositions the spinners to follow
 * the localized label widths. The radio handlers switch which group box is enabled and record the
 * scan type. bScan_Click then checks that the chosen pair is ordered, copies it into _range and,
 * for the master-and-slave scan, asks for confirmation with an estimated duration before the
 * dialog may close with OK.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.Engine.Network;

namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
    public class ScanForm : System.Windows.Forms.Form
    {      
        /// <summary>
        /// Master is the field's default and is set by the first radio handler. Slave is set while
        /// the second radio button is selected, but a scan confirmed from that group reports Both.
        /// </summary>
        public enum eScanFor { Master = 0, Slave = 1, Both = 3 }
        private const Int32 FORM_HEADER_IMAGE_HEIGHT = 75;      
        private const Int32 CONTROLS_HDISTANCE = 10;

        // Private Fields
        private eScanFor _scanType;                   
        private BACnetResourcesManager _rsm;
        private INetworkParameters _networkPars;
        /// <summary>
        /// Backs StartAddress and StopAddress. It starts as 1 to 127 and changes only when a scan
        /// click passes the order check or when _setDefaultAddressRange runs.
        /// </summary>
        private AddressRange _range;

        // Controls
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button bScan;
        private System.Windows.Forms.Label _lbMasterFromAddr;
        private System.Windows.Forms.Label _lbMasterToAddr;
        private System.Windows.Forms.GroupBox _gbScanNetwork;
        private System.Windows.Forms.RadioButton _rbScanMasterNetwork;
        private JALBERIO.UI.Controls.NumericUpDown _masterNudFrom;
        private JALBERIO.UI.Controls.NumericUpDown _masterNudTo;
        private DevComponents.DotNetBar.PanelEx GradientPanel1;
        private System.Windows.Forms.Button btCancel;
        private System.Windows.Forms.PictureBox pictureBox3;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.RadioButton _rbScanSlaveNetwork;
        private System.Windows.Forms.GroupBox _gbScanSlave;
        private JALBERIO.UI.Controls.NumericUpDown _slaveUpDownTo;
        private JALBERIO.UI.Controls.NumericUpDown _slaveUpDownFrom;
        private System.Windows.Forms.Label _lbSlaveFromAddr;
        private System.Windows.Forms.Label _lbSlaveToAddr;
        private System.Windows.Forms.Label _lbNetwork;
        private System.Windows.Forms.Label _lbRouter;
        private System.Windows.Forms.ComboBox _cmbNetworkNum;
        private System.Windows.Forms.ComboBox _cmbIpRouter;

        // Public Fields
        public ScanForm.eScanFor ScanType { get { return _scanType; } }
        public Int32 StartAddress { get { return _range.startAddress; } }
        public Int32 StopAddress { get { return _range.stopAddress; } }

        public ScanForm(BACnetResourcesManager rsm, INetworkParameters networkPars)
        {
            _networkPars = networkPars;
            _range = new AddressRange(1, 127); ;
            
            // Must run before the lines below, which assign to the controls it creates.
            InitializeComponent();

            this.SuspendLayout();
            _rsm = rsm;
            Text = _rsm.GetTextFromKey(eLocalization.KEY_SCAN_BACNET_NETWORK);
            btCancel.Text = _rsm.GetTextFromKey(eLocalization.KEY_CANCEL);
            bScan.Text = _rsm.GetTextFromKey(eLocalization.KEY_SCAN); 
            _gbScanNetwork.Text = _rsm.GetTextFromKey(eLocalization.KEY_DISCOVERY_MASTER);
            _lbMasterFromAddr.Text = _rsm.GetTextFromKey(eLocalization.KEY_FROM_ADDRESS);
            _lbMasterToAddr.Text = _rsm.GetTextFromKey(eLocalization.KEY_TO_ADDRESS);
            _gbScanSlave.Text = _rsm.GetTextFromKey(eLocalization.KEY_DISCOVERY_ALL_NETWORK);
            _lbSlaveFromAddr.Text = _rsm.GetTextFromKey(eLocalization.KEY_FROM_ADDRESS);
            _lbSlaveToAddr.Text = _rsm.GetTextFromKey(eLocalization.KEY_TO_ADDRESS);
            _lbRouter.Text = _rsm.GetTextFromKey(eLocalization.KEY_ROUTERS);
            _lbNetwork.Text = _rsm.GetTextFromKey(eLocalization.KEY_NETWORK);
            _gbScanNetwork.Enabled = true;
            _gbScanSlave.Enabled = false;
            // Setting Checked raises CheckedChanged, so _rbScanNetworkCheckedChanged runs here and
            // sets _scanType to Master.
            _rbScanMasterNetwork.Checked = true;
            // Each combo gets the single value from the network parameters and is disabled, so it
            // can only display that value. The designer also leaves both combos hidden.
            _cmbIpRouter.Items.Add(_networkPars.IPAddress);
            _cmbIpRouter.SelectedIndex = 0;
            _cmbIpRouter.Enabled = false;
            _cmbNetworkNum.Items.Add(_networkPars.NetworkNumber);
            _cmbNetworkNum.SelectedIndex = 0;
            _cmbNetworkNum.Enabled = false;
            _slaveUpDownFrom.Value = 1;
            _slaveUpDownTo.Value = 255;

            /* posiziona dinamicamente i controlli */
            _masterNudFrom.Location = new Point(_lbMasterFromAddr.Right + CONTROLS_HDISTANCE, _masterNudFrom.Location.Y);
            _masterNudTo.Location = new Point(_lbMasterToAddr.Right + CONTROLS_HDISTANCE, _masterNudTo.Location.Y);
            _slaveUpDownFrom.Location = new Point(_lbSlaveFromAddr.Right + CONTROLS_HDISTANCE, _masterNudFrom.Location.Y);
            _slaveUpDownTo.Location = new Point(_lbSlaveToAddr.Right + CONTROLS_HDISTANCE, _masterNudTo.Location.Y);

            // The "to" labels sit 50 pixels past the repositioned "from" spinners, so this must
            // follow the spinner moves above.
            _lbMasterToAddr.Location = new Point(_masterNudFrom.Right + 50, _lbMasterToAddr.Location.Y);
            _lbSlaveToAddr.Location = new Point(_slaveUpDownFrom.Right + 50, _lbSlaveToAddr.Location.Y);
            _lbNetwork.Location = new Point(_slaveUpDownFrom.Right + 50, _lbNetwork.Location.Y);
            _cmbIpRouter.Location = new Point(_lbMasterFromAddr.Right + CONTROLS_HDISTANCE, _cmbIpRouter.Location.Y);
            _cmbNetworkNum.Location = new Point(_slaveUpDownTo.Left, _cmbNetworkNum.Location.Y);

            /* GotFocus */
            _masterNudFrom.GotFocus += new System.EventHandler(_NumericUpDown_GotFocus);
            _masterNudTo.GotFocus += new System.EventHandler(_NumericUpDown_GotFocus);
            _slaveUpDownFrom.GotFocus += new System.EventHandler(_NumericUpDown_GotFocus);
            _slaveUpDownTo.GotFocus += new System.EventHandler(_NumericUpDown_GotFocus);
            
            // Setting From first raises nudFrom_ValueChanged, which raises To's minimum to From's
            // value before To receives the end of the range.
            _masterNudFrom.Value = _range.startAddress;
            _masterNudTo.Value = _range.stopAddress;
            _masterNudFrom.Select();
            ResumeLayout();
        }

        /// <summary>
        /// Returns true when cont1 is not greater than cont2, so equal values count as ordered and
        /// form a one-address range.
        /// </summary>
        private Boolean _isOrdered(decimal cont1, decimal cont2)
        {
            Boolean ordered = true;
            if (Convert.ToInt32(cont1) > Convert.ToInt32(cont2))
                ordered = false;
            return ordered;
        }

        /// <summary>
        /// Applies only to the master spinners and _range. Master gives 1 to 127, Slave gives 128
        /// to 255, and any other value, including Both, gives 1 to 255.
        /// </summary>
        private void _setDefaultAddressRange(eScanFor scantype)
        {
            if (scantype == eScanFor.Master)
            {
                this._masterNudFrom.Minimum = 1;
                this._masterNudFrom.Maximum = 127;
                this._masterNudFrom.Value = 1;
                this._masterNudTo.Minimum = 1;
                this._masterNudTo.Maximum = 127;
                this._masterNudTo.Value = 127;
                this._range = new AddressRange(1, 127);
            }
            else if (eScanFor.Slave == scantype)
            {
                this._masterNudFrom.Minimum = 128;
                this._masterNudFrom.Maximum = 255;
                this._masterNudFrom.Value = 128;
                this._masterNudTo.Minimum = 128;
                this._masterNudTo.Maximum = 255;
                this._masterNudTo.Value = 255;
                this._range = new AddressRange(128, 255);
            }
            else
            {
                this._masterNudFrom.Minimum = 1;
                this._masterNudFrom.Maximum = 255;
                this._masterNudFrom.Value = 1;
                this._masterNudTo.Minimum = 1;
                this._masterNudTo.Maximum = 255;
                this._masterNudTo.Value = 255;
                this._range = new AddressRange(1,255);
            }
        }

        #region ### Events Handlers ###
        /// <summary>
        /// bScan has DialogResult OK, so the button has already set the form's result when this
        /// runs. The assignment at the end overrides it, and None keeps the modal dialog open.
        /// </summary>
        private void bScan_Click(object sender, EventArgs e)
        {
            DialogResult ret = DialogResult.OK;
            // Only the pair belonging to the selected radio button is checked. A reversed pair,
            // such as from 20 to 10, keeps the dialog open without changing _range.
            if (_rbScanMasterNetwork.Checked ? _isOrdered(_masterNudFrom.Value, _masterNudTo.Value) : _isOrdered(_slaveUpDownFrom.Value, _slaveUpDownTo.Value))
            {
                if (_rbScanMasterNetwork.Checked)
                {
                    _range.startAddress = Convert.ToInt32(this._masterNudFrom.Value);
                    _range.stopAddress = Convert.ToInt32(this._masterNudTo.Value);
                }
                else
                {
                    _scanType = eScanFor.Both;
                    _range.startAddress = Convert.ToInt32(this._slaveUpDownFrom.Value);
                    _range.stopAddress = Convert.ToInt32(this._slaveUpDownTo.Value);
                    // The estimate multiplies the address span by the ping timeout. For 1 to 255
                    // with a timeout of 100, this gives 254 × 100 = 25400.
                    int networkNodes = _range.stopAddress - _range.startAddress;
                    int estimatedTime = networkNodes * _networkPars.PingWaitTimeOut;
                    ScanEntireNetworkForm scanConfirmation = new ScanEntireNetworkForm(estimatedTime);
                    DialogResult scanConfirmationResult = scanConfirmation.ShowDialog();
                    // Declining keeps this dialog open. _scanType is already Both and _range
                    // already holds the new pair.
                    if (scanConfirmationResult == DialogResult.No || scanConfirmationResult == DialogResult.Cancel)
                        ret = DialogResult.None;
                }
                
            }
            else
                ret = DialogResult.None;

            this.DialogResult = ret;
        }

        /// <summary>
        /// CheckedChanged also fires when a button is unchecked, so both radio handlers run
        /// whenever the selection changes. Only the focus move checks Checked.
        /// </summary>
        private void _rbScanNetworkCheckedChanged(object sender, EventArgs e)
        {
            _gbScanNetwork.Enabled = true;
            _gbScanSlave.Enabled = false;
            _scanType = eScanFor.Master;
            if (_rbScanMasterNetwork.Checked)
            {
                this._masterNudFrom.Select();
            }

                
        }

        private void _rbScanSlaveNetworkCheckedChanged(object sender, EventArgs e)
        {
            _gbScanNetwork.Enabled = false;
            _gbScanSlave.Enabled = true;
            _scanType = eScanFor.Slave;
            if (_rbScanSlaveNetwork.Checked)
            {
                this._slaveUpDownFrom.Select();
            }
           

        }

        /// <summary>
        /// Casts to the standard NumericUpDown and selects as many characters as the value's text
        /// has, so typing replaces the whole number. For example, a value of 127 selects 3
        /// characters.
        /// </summary>
        private void _NumericUpDown_GotFocus(object sender, System.EventArgs e)
        {
            System.Windows.Forms.NumericUpDown senderNumericUpDown = (System.Windows.Forms.NumericUpDown)sender;
            senderNumericUpDown.Select(0, senderNumericUpDown.Value.ToString().Length);
        }

        /// <summary>
        /// Keeps the master "to" spinner from being set below "from". The slave pair has no such
        /// link and relies on the order check in bScan_Click.
        /// </summary>
        private void nudFrom_ValueChanged(object sender, EventArgs e)
        {
            this._masterNudTo.Minimum = this._masterNudFrom.Value;
        }

        /// <summary>
        /// The designer also makes this the form's CancelButton with DialogResult Cancel, so
        /// pressing Esc gives the same result.
        /// </summary>
        private void btCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and nests the controls. The constructor later replaces the captions, several
        /// positions and the spinner values set here.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ScanForm));
            this._lbMasterFromAddr = new System.Windows.Forms.Label();
            this._lbMasterToAddr = new System.Windows.Forms.Label();
            this._gbScanNetwork = new System.Windows.Forms.GroupBox();
            this._masterNudTo = new JALBERIO.UI.Controls.NumericUpDown();
            this._masterNudFrom = new JALBERIO.UI.Controls.NumericUpDown();
            this._rbScanMasterNetwork = new System.Windows.Forms.RadioButton();
            this.bScan = new System.Windows.Forms.Button();
            this.GradientPanel1 = new DevComponents.DotNetBar.PanelEx();
            this._rbScanSlaveNetwork = new System.Windows.Forms.RadioButton();
            this._gbScanSlave = new System.Windows.Forms.GroupBox();
            this._lbNetwork = new System.Windows.Forms.Label();
            this._lbRouter = new System.Windows.Forms.Label();
            this._cmbNetworkNum = new System.Windows.Forms.ComboBox();
            this._cmbIpRouter = new System.Windows.Forms.ComboBox();
            this._slaveUpDownTo = new JALBERIO.UI.Controls.NumericUpDown();
            this._slaveUpDownFrom = new JALBERIO.UI.Controls.NumericUpDown();
            this._lbSlaveFromAddr = new System.Windows.Forms.Label();
            this._lbSlaveToAddr = new System.Windows.Forms.Label();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.btCancel = new System.Windows.Forms.Button();
            this._gbScanNetwork.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._masterNudTo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._masterNudFrom)).BeginInit();
            this.GradientPanel1.SuspendLayout();
            this._gbScanSlave.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._slaveUpDownTo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._slaveUpDownFrom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // _lbMasterFromAddr
            // 
            this._lbMasterFromAddr.AutoSize = true;
            this._lbMasterFromAddr.Location = new System.Drawing.Point(22, 36);
            this._lbMasterFromAddr.Name = "_lbMasterFromAddr";
            this._lbMasterFromAddr.Size = new System.Drawing.Size(27, 13);
            this._lbMasterFromAddr.TabIndex = 2;
            this._lbMasterFromAddr.Text = "from";
            // 
            // _lbMasterToAddr
            // 
            this._lbMasterToAddr.AutoSize = true;
            this._lbMasterToAddr.Location = new System.Drawing.Point(271, 36);
            this._lbMasterToAddr.Name = "_lbMasterToAddr";
            this._lbMasterToAddr.Size = new System.Drawing.Size(16, 13);
            this._lbMasterToAddr.TabIndex = 3;
            this._lbMasterToAddr.Text = "to";
            // 
            // _gbScanNetwork
            // 
            this._gbScanNetwork.BackColor = System.Drawing.Color.Transparent;
            this._gbScanNetwork.Controls.Add(this._masterNudTo);
            this._gbScanNetwork.Controls.Add(this._masterNudFrom);
            this._gbScanNetwork.Controls.Add(this._lbMasterFromAddr);
            this._gbScanNetwork.Controls.Add(this._lbMasterToAddr);
            this._gbScanNetwork.Location = new System.Drawing.Point(36, 101);
            this._gbScanNetwork.Name = "_gbScanNetwork";
            this._gbScanNetwork.Size = new System.Drawing.Size(628, 76);
            this._gbScanNetwork.TabIndex = 9;
            this._gbScanNetwork.TabStop = false;
            this._gbScanNetwork.Text = "Discovery Master on the Network";
            // 
            // _masterNudTo
            // 
            this._masterNudTo.Location = new System.Drawing.Point(338, 34);
            this._masterNudTo.Maximum = new decimal(new int[] { 127, 0, 0, 0 });
            this._masterNudTo.Minimum = new decimal(new int[] { 2, 0, 0, 0 });
            this._masterNudTo.Name = "_masterNudTo";
            this._masterNudTo.Size = new System.Drawing.Size(70, 20);
            this._masterNudTo.TabIndex = 1;
            this._masterNudTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this._masterNudTo.Value = new decimal(new int[] { 10, 0, 0, 0 });
            // 
            // _masterNudFrom
            // 
            this._masterNudFrom.Location = new System.Drawing.Point(126, 34);
            this._masterNudFrom.Maximum = new decimal(new int[] { 254, 0, 0, 0 });
            this._masterNudFrom.Name = "_masterNudFrom";
            this._masterNudFrom.Size = new System.Drawing.Size(70, 20);
            this._masterNudFrom.TabIndex = 0;
            this._masterNudFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this._masterNudFrom.Value = new decimal(new int[] { 1, 0, 0, 0 });
            this._masterNudFrom.ValueChanged += new System.EventHandler(this.nudFrom_ValueChanged);
            // 
            // _rbScanMasterNetwork
            // 
            this._rbScanMasterNetwork.AutoSize = true;
            this._rbScanMasterNetwork.BackColor = System.Drawing.Color.Transparent;
            this._rbScanMasterNetwork.Location = new System.Drawing.Point(16, 101);
            this._rbScanMasterNetwork.Name = "_rbScanMasterNetwork";
            this._rbScanMasterNetwork.Size = new System.Drawing.Size(14, 13);
            this._rbScanMasterNetwork.TabIndex = 10;
            this._rbScanMasterNetwork.TabStop = true;
            this._rbScanMasterNetwork.UseVisualStyleBackColor = false;
            this._rbScanMasterNetwork.CheckedChanged += new System.EventHandler(this._rbScanNetworkCheckedChanged);
            // 
            // bScan
            // 
            this.bScan.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bScan.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.bScan.Location = new System.Drawing.Point(508, 312);
            this.bScan.Name = "bScan";
            this.bScan.Size = new System.Drawing.Size(75, 23);
            this.bScan.TabIndex = 6;
            this.bScan.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.bScan.UseVisualStyleBackColor = true;
            this.bScan.Click += new System.EventHandler(this.bScan_Click);
            // 
            // GradientPanel1
            // 
            this.GradientPanel1.CanvasColor = System.Drawing.SystemColors.Control;
            this.GradientPanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.GradientPanel1.Controls.Add(this._rbScanSlaveNetwork);
            this.GradientPanel1.Controls.Add(this._gbScanSlave);
            this.GradientPanel1.Controls.Add(this.pictureBox3);
            this.GradientPanel1.Controls.Add(this.pictureBox2);
            this.GradientPanel1.Controls.Add(this.pictureBox1);
            this.GradientPanel1.Controls.Add(this.btCancel);
            this.GradientPanel1.Controls.Add(this._gbScanNetwork);
            this.GradientPanel1.Controls.Add(this.bScan);
            this.GradientPanel1.Controls.Add(this._rbScanMasterNetwork);
            this.GradientPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GradientPanel1.Location = new System.Drawing.Point(0, 0);
            this.GradientPanel1.Name = "GradientPanel1";
            this.GradientPanel1.Size = new System.Drawing.Size(694, 369);
            this.GradientPanel1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.GradientPanel1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.GradientPanel1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.GradientPanel1.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile;
            this.GradientPanel1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.GradientPanel1.Style.GradientAngle = 90;
            this.GradientPanel1.TabIndex = 13;
            // 
            // _rbScanSlaveNetwork
            // 
            this._rbScanSlaveNetwork.AutoSize = true;
            this._rbScanSlaveNetwork.BackColor = System.Drawing.Color.Transparent;
            this._rbScanSlaveNetwork.Location = new System.Drawing.Point(16, 206);
            this._rbScanSlaveNetwork.Name = "_rbScanSlaveNetwork";
            this._rbScanSlaveNetwork.Size = new System.Drawing.Size(14, 13);
            this._rbScanSlaveNetwork.TabIndex = 9;
            this._rbScanSlaveNetwork.TabStop = true;
            this._rbScanSlaveNetwork.UseVisualStyleBackColor = false;
            this._rbScanSlaveNetwork.CheckedChanged += new System.EventHandler(this._rbScanSlaveNetworkCheckedChanged);
            // 
            // _gbScanSlave
            // 
            this._gbScanSlave.BackColor = System.Drawing.Color.Transparent;
            this._gbScanSlave.Controls.Add(this._lbNetwork);
            this._gbScanSlave.Controls.Add(this._lbRouter);
            this._gbScanSlave.Controls.Add(this._cmbNetworkNum);
            this._gbScanSlave.Controls.Add(this._cmbIpRouter);
            this._gbScanSlave.Controls.Add(this._slaveUpDownTo);
            this._gbScanSlave.Controls.Add(this._slaveUpDownFrom);
            this._gbScanSlave.Controls.Add(this._lbSlaveFromAddr);
            this._gbScanSlave.Controls.Add(this._lbSlaveToAddr);
            this._gbScanSlave.Location = new System.Drawing.Point(36, 206);
            this._gbScanSlave.Name = "_gbScanSlave";
            this._gbScanSlave.Size = new System.Drawing.Size(628, 87);
            this._gbScanSlave.TabIndex = 10;
            this._gbScanSlave.TabStop = false;
            this._gbScanSlave.Text = "Discovery Master and Slave on the Network";
            // 
            // _lbNetwork
            // 
            this._lbNetwork.AutoSize = true;
            this._lbNetwork.Location = new System.Drawing.Point(550, 47);
            this._lbNetwork.Name = "_lbNetwork";
            this._lbNetwork.Size = new System.Drawing.Size(50, 13);
            this._lbNetwork.TabIndex = 19;
            this._lbNetwork.Text = "Network:";
            this._lbNetwork.Visible = false;
            // 
            // _lbRouter
            // 
            this._lbRouter.AutoSize = true;
            this._lbRouter.Location = new System.Drawing.Point(550, 34);
            this._lbRouter.Name = "_lbRouter";
            this._lbRouter.Size = new System.Drawing.Size(42, 13);
            this._lbRouter.TabIndex = 19;
            this._lbRouter.Text = "Router:";
            this._lbRouter.Visible = false;
            // 
            // _cmbNetworkNum
            // 
            this._cmbNetworkNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this._cmbNetworkNum.FormattingEnabled = true;
            this._cmbNetworkNum.Location = new System.Drawing.Point(447, 19);
            this._cmbNetworkNum.Name = "_cmbNetworkNum";
            this._cmbNetworkNum.Size = new System.Drawing.Size(100, 21);
            this._cmbNetworkNum.TabIndex = 5;
            this._cmbNetworkNum.Visible = false;
            // 
            // _cmbIpRouter
            // 
            this._cmbIpRouter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this._cmbIpRouter.FormattingEnabled = true;
            this._cmbIpRouter.Location = new System.Drawing.Point(447, 44);
            this._cmbIpRouter.Name = "_cmbIpRouter";
            this._cmbIpRouter.Size = new System.Drawing.Size(100, 21);
            this._cmbIpRouter.TabIndex = 4;
            this._cmbIpRouter.Visible = false;
            // 
            // _slaveUpDownTo
            // 
            this._slaveUpDownTo.Location = new System.Drawing.Point(338, 34);
            this._slaveUpDownTo.Maximum = new decimal(new int[] { 255, 0, 0, 0 });
            this._slaveUpDownTo.Minimum = new decimal(new int[] { 2, 0, 0, 0 });
            this._slaveUpDownTo.Name = "_slaveUpDownTo";
            this._slaveUpDownTo.Size = new System.Drawing.Size(70, 20);
            this._slaveUpDownTo.TabIndex = 3;
            this._slaveUpDownTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this._slaveUpDownTo.Value = new decimal(new int[] { 3, 0, 0, 0 });
            // 
            // _slaveUpDownFrom
            // 
            this._slaveUpDownFrom.Location = new System.Drawing.Point(126, 34);
            this._slaveUpDownFrom.Maximum = new decimal(new int[] { 254, 0, 0, 0 });
            this._slaveUpDownFrom.Name = "_slaveUpDownFrom";
            this._slaveUpDownFrom.Size = new System.Drawing.Size(70, 20);
            this._slaveUpDownFrom.TabIndex = 2;
            this._slaveUpDownFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this._slaveUpDownFrom.Value = new decimal(new int[] { 3, 0, 0, 0 });
            // 
            // _lbSlaveFromAddr
            // 
            this._lbSlaveFromAddr.AutoSize = true;
            this._lbSlaveFromAddr.Location = new System.Drawing.Point(22, 36);
            this._lbSlaveFromAddr.Name = "_lbSlaveFromAddr";
            this._lbSlaveFromAddr.Size = new System.Drawing.Size(27, 13);
            this._lbSlaveFromAddr.TabIndex = 2;
            this._lbSlaveFromAddr.Text = "from";
            // 
            // _lbSlaveToAddr
            // 
            this._lbSlaveToAddr.AutoSize = true;
            this._lbSlaveToAddr.Location = new System.Drawing.Point(271, 36);
            this._lbSlaveToAddr.Name = "_lbSlaveToAddr";
            this._lbSlaveToAddr.Size = new System.Drawing.Size(16, 13);
            this._lbSlaveToAddr.TabIndex = 3;
            this._lbSlaveToAddr.Text = "to";
            // 
            // pictureBox3
            // 
            this.pictureBox3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox3.Image = Resources._03_ToolName;
            this.pictureBox3.Location = new System.Drawing.Point(424, 0);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new System.Drawing.Size(270, 75);
            this.pictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 16;
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox2.Image = Resources._02_ResizableArea;
            this.pictureBox2.Location = new System.Drawing.Point(208, 0);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(216, 75);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 15;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = Resources._01_Logo;
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(210, 75);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 14;
            this.pictureBox1.TabStop = false;
            // 
            // btCancel
            // 
            this.btCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btCancel.Location = new System.Drawing.Point(589, 312);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.TabIndex = 7;
            this.btCancel.UseVisualStyleBackColor = true;
            this.btCancel.Click += new System.EventHandler(this.btCancel_Click);
            // 
            // ScanForm
            // 
            this.AcceptButton = this.bScan;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btCancel;
            this.ClientSize = new System.Drawing.Size(694, 369);
            this.Controls.Add(this.GradientPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ScanForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this._gbScanNetwork.ResumeLayout(false);
            this._gbScanNetwork.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._masterNudTo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._masterNudFrom)).EndInit();
            this.GradientPanel1.ResumeLayout(false);
            this.GradientPanel1.PerformLayout();
            this._gbScanSlave.ResumeLayout(false);
            this._gbScanSlave.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._slaveUpDownTo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._slaveUpDownFrom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
