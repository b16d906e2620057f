/*
 * A modal settings dialog that loads network, polling and BACnet protocol values from two settings
 * objects into controls and writes the edited values back into those same objects. The constructor
 * builds the controls, sets localized texts and aligns inputs beside their labels, and then fills
 * the inputs. OK converts every input and assigns it; if a conversion fails, an error box appears
 * and the dialog stays open. Reset asks for confirmation, restores the session's settings and
 * reloads the controls from the session, setting a flag the caller can read. The Who-Is timeout is
 * stored in seconds (20, 10, 5) but shown as combo index 0, 1, 2.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;

using System.Resources;

using JALBERIO.FXCommProBacNet.UI.Application.Session.Settings;

using JALBERIO.FXCommProBacNet.UI.Application.Properties;


namespace JALBERIO.FXCommProBacNet.UI.Application.Session
{
    public class FrmSettings : Form
    {
        #region Statics
        /// <summary>
        /// Member names are passed through ToString as resource keys for the combo texts, so
        /// renaming them changes the lookup. Their order is the combo index order, where 0 is 20 s,
        /// 1 is 10 s and 2 is 5 s. FieldsNumber is not added to the combo.
        /// </summary>
        private enum eCbTimeout { KEY_SETTINGS_TABNET_NETWORK_TIMEOUT_SLOW=0, KEY_SETTINGS_TABNET_NETWORK_TIMEOUT_MEDIUM, KEY_SETTINGS_TABNET_NETWORK_TIMEOUT_FAST, FieldsNumber }
        /// <summary>
        /// Horizontal gap in pixels between the right edge of a label column and the input controls
        /// placed after it.
        /// </summary>
        private const int CONTROLS_HDISTANCE = 10;

        #endregion
        #region Attributes

        /// <summary>
        /// Edited in place: btOk_Click writes the dialog's values straight into this object and the
        /// next one.
        /// </summary>
        private ProtocolSettings _clonedProtocolSettings;
        private ObjectSettings _clonedObjectSettings;
        /// <summary>
        /// Used only by the reset path, which restores this session's settings and reads its
        /// ProtocolSettings and ObjectSettings.
        /// </summary>
        private Session _currentSession;
        /// <summary>
        /// Set only by SetDefaultValues, never cleared here, and exposed through ResetToDefault.
        /// </summary>
        private bool _resetToDefault = false;
        /// <summary>
        /// When true, OK shows a restart warning if the confirm-request timeout or the retry count
        /// has changed.
        /// </summary>
        private bool _connectionOpened = false;
        private BACnetResourcesManager _rsm;
        #endregion
        #region Constructors

        /// <summary>
        /// Order matters: InitializeComponent creates the controls, and _InitControls adds the
        /// three combo items before _InitValues sets SelectedIndex. On an empty ComboBox that index
        /// would be out of range.
        /// </summary>
        public FrmSettings(ProtocolSettings clonedProtocolSettings, ObjectSettings clonedObjectSettings, Session currentSession, bool connected)
        {
            InitializeComponent();

            _rsm =BACnetResourcesManager.Instance();
            
            _clonedProtocolSettings = clonedProtocolSettings;
            _clonedObjectSettings = clonedObjectSettings;
            _currentSession = currentSession;
            _connectionOpened = connected;

            _InitControls();
            _InitValues();
        }
        #endregion
        #region Methods

        /// <summary>
        /// Sets localized texts first and positions afterwards, because the labels are AutoSize and
        /// their Right edges depend on the new text.
        /// </summary>
        private void _InitControls()
        {
            ShowInTaskbar = false;
            // Tab's text
            tabItemNetwork.Text = _rsm.GetTextFromKey(eLocalization.KEY_NETWORK);
            tabItemPoll.Text = _rsm.GetTextFromKey(eLocalization.KEY_POLLING_RATE);
            tabBACnetProtocolSettings.Text = _rsm.GetTextFromKey(eLocalization.KEY_BACNET_PROTOCOL_SETTINGS);
            
            // Labels and groupbox's text
            gbNetwork.Text = _rsm.GetTextFromKey(eLocalization.KEY_NETWORK_PARAMETERS);
            _lbMasterWhoIsTimeOut.Text = _rsm.GetTextFromKey(eLocalization.KEY_IAM_TIMEOUT);
            _lbSlaveResponsetimeOut.Text = _rsm.GetTextFromKey(eLocalization.KEY_SLAVE_RESPONSE_TIMEOUT);

            gbDevice.Text = _rsm.GetTextFromKey(eLocalization.KEY_DEVICE_POLLING_PARAMETERS);
            lbDevPoll.Text = _rsm.GetTextFromKey(eLocalization.KEY_POLLING_RATE) + " (s)";

            gbObjs.Text = _rsm.GetTextFromKey(eLocalization.KEY_OBJECT_POLLING_PARAMETERS);
            lbObjPoll.Text = _rsm.GetTextFromKey(eLocalization.KEY_POLLING_RATE) + " (s)";

            gbAPDUTimeout.Text = _rsm.GetTextFromKey(eLocalization.KEY_APDUTIMEOUT);
            _lbconfermTimeout.Text = _rsm.GetTextFromKey(eLocalization.KEY_CONFIRM_REQUEST_TIMEOUT) + " (s)";

            gbBACnetWritePropertyService.Text = _rsm.GetTextFromKey(eLocalization.KEY_BACNET_WRITE_PROPERTY_SERVICE);
            lbWritePriority.Text = _rsm.GetTextFromKey(eLocalization.KEY_WRITE_PRIORITY);
            btCancel.Text = _rsm.GetTextFromKey(eLocalization.KEY_CANCEL);
            btOk.Text = _rsm.GetTextFromKey(eLocalization.KEY_OK);
            btSetDef.Text = _rsm.GetTextFromKey(eLocalization.KEY_RESET);

            // Tab timeout
            _cbTimeOut.Items.Add((Utilities.GetTextFromKey(_rsm, eCbTimeout.KEY_SETTINGS_TABNET_NETWORK_TIMEOUT_SLOW.ToString())));
            _cbTimeOut.Items.Add((Utilities.GetTextFromKey(_rsm, eCbTimeout.KEY_SETTINGS_TABNET_NETWORK_TIMEOUT_MEDIUM.ToString())));
            _cbTimeOut.Items.Add((Utilities.GetTextFromKey(_rsm, eCbTimeout.KEY_SETTINGS_TABNET_NETWORK_TIMEOUT_FAST.ToString())));

            // gets the focus on ok button
            btOk.Focus();

            // Inputs in a group share one column that starts at the wider label's right edge plus
            // 10. For example, labels ending at x=160 and x=234 put both inputs at x=244.
            int xRelLoc = CONTROLS_HDISTANCE;
            if (_lbMasterWhoIsTimeOut.Right > _lbSlaveResponsetimeOut.Right)
            {
                xRelLoc += _lbMasterWhoIsTimeOut.Right;
            }
            else
            {
                xRelLoc += _lbSlaveResponsetimeOut.Right;
            }

            _cbTimeOut.Location = new Point(xRelLoc, _cbTimeOut.Location.Y);
            // Uses the label's Y rather than the text box's own Y, so the box lines up with its
            // label.
            _txtSlaveWaitTimeOut.Location = new Point(xRelLoc, _lbSlaveResponsetimeOut.Location.Y);

            // Tab polling rates 
            xRelLoc = CONTROLS_HDISTANCE;
            if (lbDevPoll.Right > lbObjPoll.Right)
            {
                xRelLoc += lbDevPoll.Right;
            }
            else
            {
                xRelLoc += lbObjPoll.Right;
            }
            _nudDevPoll.Location = new Point(xRelLoc, _nudDevPoll.Location.Y);
            _nudObjPoll.Location = new Point(xRelLoc, _nudObjPoll.Location.Y);

            xRelLoc = CONTROLS_HDISTANCE;
            if (_lbconfermTimeout.Right > lbWritePriority.Right)
            {
                xRelLoc += _lbconfermTimeout.Right;
            }
            else
            {
                xRelLoc += lbWritePriority.Right;
            }
            _nudconfermTimeout.Location = new Point(xRelLoc, _lbconfermTimeout.Location.Y);
            // The retry spinner is placed after its own label only and is not part of the shared
            // column.
            _numNofRetry.Location = new Point(_lbNofRetry.Right + CONTROLS_HDISTANCE, _lbNofRetry.Location.Y);
            _nudWritePriority.Location = new Point(xRelLoc, lbWritePriority.Location.Y);


            // Tab BACnet protocol settings
            tabBACnetProtocolSettings.Visible = true;
        }
        
        /// <summary>
        /// Copies the stored values into the controls; nothing is written back until OK.
        /// </summary>
        private void _InitValues()
        {
            decimal val;

            // Tab time out
            int time = _clonedProtocolSettings.WhoIsWaitTimeOut;
            // Maps seconds to combo index: 5→2, 10→1, 20→0. Any other value selects index 2, the
            // same as 5 s.
            switch (time)
            {
                case 5:
                    _cbTimeOut.SelectedIndex = 2;
                    break;
                case 10:
                    _cbTimeOut.SelectedIndex = 1;
                    break;
                case 20:
                    _cbTimeOut.SelectedIndex = 0;
                    break;
                default:
                    _cbTimeOut.SelectedIndex = 2;
                    break;
            }
            _nudconfermTimeout.Value = (decimal)_clonedProtocolSettings.ConfirmRequestTimeout;
            _numNofRetry.Value = (decimal)_clonedProtocolSettings.NumberOfRetry;

            _nudWritePriority.Value = (decimal)_clonedObjectSettings.WritePropertyPriority;
            _txtSlaveWaitTimeOut.Text = _clonedProtocolSettings.PingWaitTimeOut.ToString();

            // Tab poll
            val = (decimal)_clonedObjectSettings.DevicePollingRate;
            // Only the lower bound is clamped. A stored device rate of 0 shows as the designer
            // minimum of 10; the object rate minimum is 1.
            if (val < _nudDevPoll.Minimum) val = _nudDevPoll.Minimum;
            _nudDevPoll.Value = val;

            val = (decimal)_clonedObjectSettings.ObjectPollingRate;
            if (val < _nudObjPoll.Minimum) val = _nudObjPoll.Minimum;
            _nudObjPoll.Value = val;

        }
        #endregion

        #region Events Handlers
        /// <summary>
        /// True once the user has confirmed a reset while this dialog was open, even if the dialog
        /// is then cancelled.
        /// </summary>
        public bool ResetToDefault
        {
            get { return _resetToDefault; }
        }

        /// <summary>
        /// btOk has DialogResult.OK, so the form closes after this handler unless the catch block
        /// sets DialogResult to None.
        /// </summary>
        private void btOk_Click(object sender, EventArgs e)
        {
            try
            {
                // Tab network
                switch (_cbTimeOut.SelectedIndex)
                {
                    case 0:
                        _clonedProtocolSettings.WhoIsWaitTimeOut = 20;
                        break;
                    case 1:
                        _clonedProtocolSettings.WhoIsWaitTimeOut = 10;
                        break;
                    case 2:
                        _clonedProtocolSettings.WhoIsWaitTimeOut = 5;
                        break;
                }
                int confirmRequestTimeout = Convert.ToInt32(_nudconfermTimeout.Value);
                int nofRetry = Convert.ToInt32(_numNofRetry.Value);

                // The comparison must run before the assignments below overwrite
                // ConfirmRequestTimeout and NumberOfRetry; otherwise the values would always be
                // equal.
                if (_connectionOpened)
                {
                    if ((_clonedProtocolSettings.ConfirmRequestTimeout != confirmRequestTimeout)
                        || (_clonedProtocolSettings.NumberOfRetry != nofRetry))
                    {
                        MessageBox.Show("You must restart Fx CommPro BAcnet to apply new settings", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
                // The only free-text input: empty or non-numeric text throws FormatException and
                // too large a number throws OverflowException, both caught below. Fields assigned
                // before the failing line keep their new values.
                _clonedProtocolSettings.PingWaitTimeOut = Convert.ToInt32(_txtSlaveWaitTimeOut.Text);
                _clonedObjectSettings.WritePropertyPriority = Convert.ToInt32(_nudWritePriority.Value);
                _clonedProtocolSettings.ConfirmRequestTimeout = confirmRequestTimeout;
                _clonedProtocolSettings.NumberOfRetry = nofRetry;

                // Tab polling rate
                decimal nudVal;
                nudVal = _nudDevPoll.Value;
                _clonedObjectSettings.DevicePollingRate = Convert.ToInt32(nudVal);
                nudVal = _nudObjPoll.Value;
                _clonedObjectSettings.ObjectPollingRate = Convert.ToInt32(nudVal);
            }
            catch (Exception)
            {
                MessageBox.Show("Invalid Number", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // None cancels the automatic close, so the user can correct the input.
                this.DialogResult = DialogResult.None;
            }
        }

        /// <summary>
        /// The confirmation texts come from the resource manager by key; only an OK answer resets.
        /// </summary>
        private void btSetDef_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(_rsm.GetString("KEY_MSGBOX_RESETDEF_TEXT"),
                        _rsm.GetString("KEY_MSGBOX_RESETDEF_CAPTION"),
                        MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK)
            {
                SetDefaultValues();
            }
        }

        /// <summary>
        /// Reads the defaults from the session after RestoreSettings, not from the objects passed
        /// to the constructor. Those objects receive the values only if OK is pressed afterwards.
        /// </summary>
        private void SetDefaultValues()
        {
            _resetToDefault = true;
            _currentSession.RestoreSettings();
            // Tab time out
            int time = _currentSession.ProtocolSettings.WhoIsWaitTimeOut;
            switch (time)
            {
                case 5:
                    _cbTimeOut.SelectedIndex = 2;
                    break;
                case 10:
                    _cbTimeOut.SelectedIndex = 1;
                    break;
                case 20:
                    _cbTimeOut.SelectedIndex = 0;
                    break;
                default:
                    // Unlike _InitValues, an unrecognised timeout here selects index 1 (10 s).
                    _cbTimeOut.SelectedIndex = 1;
                    break;
            }
            _txtSlaveWaitTimeOut.Text = _currentSession.ProtocolSettings.PingWaitTimeOut.ToString();

            // Tab poll
            _nudDevPoll.Value = _currentSession.ObjectSettings.DevicePollingRate;
            _nudObjPoll.Value = _currentSession.ObjectSettings.ObjectPollingRate;
            _nudconfermTimeout.Value = (decimal)_currentSession.ProtocolSettings.ConfirmRequestTimeout;
            _numNofRetry.Value = _currentSession.ProtocolSettings.NumberOfRetry;
            _nudWritePriority.Value = (decimal)_currentSession.ObjectSettings.WritePropertyPriority;
            
        } 
     
        #endregion
        #region User generated code

        /// <summary>
        /// Designer container; Dispose releases it together with the form.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmSettings));
            this.tabContSettings = new DevComponents.DotNetBar.TabControl();
            this.tabControlPoll = new DevComponents.DotNetBar.TabControlPanel();
            this.gbObjs = new System.Windows.Forms.GroupBox();
            this._nudObjPoll = new JALBERIO.UI.Controls.NumericUpDown();
            this.lbObjPoll = new System.Windows.Forms.Label();
            this.gbDevice = new System.Windows.Forms.GroupBox();
            this._nudDevPoll = new JALBERIO.UI.Controls.NumericUpDown();
            this.lbDevPoll = new System.Windows.Forms.Label();
            this.tabItemPoll = new DevComponents.DotNetBar.TabItem(this.components);
            this.tabControlNetwork = new DevComponents.DotNetBar.TabControlPanel();
            this.gbNetwork = new System.Windows.Forms.GroupBox();
            this._lbSec = new System.Windows.Forms.Label();
            this._txtSlaveWaitTimeOut = new System.Windows.Forms.TextBox();
            this._lbSlaveResponsetimeOut = new System.Windows.Forms.Label();
            this._lbMasterWhoIsTimeOut = new System.Windows.Forms.Label();
            this._cbTimeOut = new System.Windows.Forms.ComboBox();
            this.tabItemNetwork = new DevComponents.DotNetBar.TabItem(this.components);
            this.tabControlPanel1 = new DevComponents.DotNetBar.TabControlPanel();
            this.gbAPDUTimeout = new System.Windows.Forms.GroupBox();
            this._numNofRetry = new JALBERIO.UI.Controls.NumericUpDown();
            this._nudconfermTimeout = new JALBERIO.UI.Controls.NumericUpDown();
            this._lbNofRetry = new System.Windows.Forms.Label();
            this._lbconfermTimeout = new System.Windows.Forms.Label();
            this.gbBACnetWritePropertyService = new System.Windows.Forms.GroupBox();
            this._nudWritePriority = new JALBERIO.UI.Controls.NumericUpDown();
            this.lbWritePriority = new System.Windows.Forms.Label();
            this.tabBACnetProtocolSettings = new DevComponents.DotNetBar.TabItem(this.components);
            this.btSetDef = new System.Windows.Forms.Button();
            this.btCancel = new System.Windows.Forms.Button();
            this.btOk = new System.Windows.Forms.Button();
            this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
            this.panelEx2 = new DevComponents.DotNetBar.PanelEx();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.tabContSettings)).BeginInit();
            this.tabContSettings.SuspendLayout();
            this.tabControlPoll.SuspendLayout();
            this.gbObjs.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._nudObjPoll)).BeginInit();
            this.gbDevice.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._nudDevPoll)).BeginInit();
            this.tabControlNetwork.SuspendLayout();
            this.gbNetwork.SuspendLayout();
            this.tabControlPanel1.SuspendLayout();
            this.gbAPDUTimeout.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._numNofRetry)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._nudconfermTimeout)).BeginInit();
            this.gbBACnetWritePropertyService.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._nudWritePriority)).BeginInit();
            this.panelEx1.SuspendLayout();
            this.panelEx2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // tabContSettings
            // 
            this.tabContSettings.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabContSettings.CanReorderTabs = false;
            this.tabContSettings.Controls.Add(this.tabControlPanel1);
            this.tabContSettings.Controls.Add(this.tabControlNetwork);
            this.tabContSettings.Controls.Add(this.tabControlPoll);
            this.tabContSettings.Location = new System.Drawing.Point(12, 99);
            this.tabContSettings.Name = "tabContSettings";
            this.tabContSettings.SelectedTabFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.tabContSettings.SelectedTabIndex = 0;
            this.tabContSettings.Size = new System.Drawing.Size(570, 224);
            this.tabContSettings.Style = DevComponents.DotNetBar.eTabStripStyle.Flat;
            this.tabContSettings.TabIndex = 0;
            this.tabContSettings.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox;
            this.tabContSettings.Tabs.Add(this.tabItemNetwork);
            this.tabContSettings.Tabs.Add(this.tabItemPoll);
            this.tabContSettings.Tabs.Add(this.tabBACnetProtocolSettings);
            // 
            // tabControlPoll
            // 
            this.tabControlPoll.Controls.Add(this.gbObjs);
            this.tabControlPoll.Controls.Add(this.gbDevice);
            this.tabControlPoll.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControlPoll.Location = new System.Drawing.Point(0, 25);
            this.tabControlPoll.Name = "tabControlPoll";
            this.tabControlPoll.Padding = new System.Windows.Forms.Padding(1);
            this.tabControlPoll.Size = new System.Drawing.Size(570, 199);
            this.tabControlPoll.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((int)(((byte)(236)))), ((int)(((byte)(233)))), ((int)(((byte)(215)))));
            this.tabControlPoll.Style.BackColor2.Color = System.Drawing.Color.White;
            this.tabControlPoll.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.tabControlPoll.Style.BorderColor.Color = System.Drawing.Color.FromArgb(((int)(((byte)(172)))), ((int)(((byte)(168)))), ((int)(((byte)(153)))));
            this.tabControlPoll.Style.BorderSide = ((DevComponents.DotNetBar.eBorderSide)(((DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Right) 
            | DevComponents.DotNetBar.eBorderSide.Bottom)));
            this.tabControlPoll.Style.GradientAngle = 90;
            this.tabControlPoll.TabIndex = 2;
            this.tabControlPoll.TabItem = this.tabItemPoll;
            // 
            // gbObjs
            // 
            this.gbObjs.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gbObjs.BackColor = System.Drawing.Color.Transparent;
            this.gbObjs.Controls.Add(this._nudObjPoll);
            this.gbObjs.Controls.Add(this.lbObjPoll);
            this.gbObjs.Location = new System.Drawing.Point(12, 103);
            this.gbObjs.Name = "gbObjs";
            this.gbObjs.Size = new System.Drawing.Size(540, 78);
            this.gbObjs.TabIndex = 1;
            this.gbObjs.TabStop = false;
            this.gbObjs.Text = "gbObjs";
            // 
            // _nudObjPoll
            // 
            this._nudObjPoll.Location = new System.Drawing.Point(85, 29);
            this._nudObjPoll.Maximum = new decimal(new int[] {
            360,
            0,
            0,
            0});
            this._nudObjPoll.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this._nudObjPoll.Name = "_nudObjPoll";
            this._nudObjPoll.Size = new System.Drawing.Size(41, 20);
            this._nudObjPoll.TabIndex = 1;
            this._nudObjPoll.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // lbObjPoll
            // 
            this.lbObjPoll.AutoSize = true;
            this.lbObjPoll.Location = new System.Drawing.Point(15, 33);
            this.lbObjPoll.Name = "lbObjPoll";
            this.lbObjPoll.Size = new System.Drawing.Size(48, 13);
            this.lbObjPoll.TabIndex = 0;
            this.lbObjPoll.Text = "lbObjPoll";
            // 
            // gbDevice
            // 
            this.gbDevice.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gbDevice.BackColor = System.Drawing.Color.Transparent;
            this.gbDevice.Controls.Add(this._nudDevPoll);
            this.gbDevice.Controls.Add(this.lbDevPoll);
            this.gbDevice.Location = new System.Drawing.Point(12, 10);
            this.gbDevice.Name = "gbDevice";
            this.gbDevice.Size = new System.Drawing.Size(540, 71);
            this.gbDevice.TabIndex = 0;
            this.gbDevice.TabStop = false;
            this.gbDevice.Text = "gbDevice";
            // 
            // _nudDevPoll
            // 
            this._nudDevPoll.Location = new System.Drawing.Point(85, 25);
            this._nudDevPoll.Maximum = new decimal(new int[] {
            360,
            0,
            0,
            0});
            this._nudDevPoll.Minimum = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this._nudDevPoll.Name = "_nudDevPoll";
            this._nudDevPoll.Size = new System.Drawing.Size(41, 20);
            this._nudDevPoll.TabIndex = 1;
            this._nudDevPoll.Value = new decimal(new int[] {
            10,
            0,
            0,
            0});
            // 
            // lbDevPoll
            // 
            this.lbDevPoll.AutoSize = true;
            this.lbDevPoll.Location = new System.Drawing.Point(15, 29);
            this.lbDevPoll.Name = "lbDevPoll";
            this.lbDevPoll.Size = new System.Drawing.Size(52, 13);
            this.lbDevPoll.TabIndex = 0;
            this.lbDevPoll.Text = "lbDevPoll";
            // 
            // tabItemPoll
            // 
            this.tabItemPoll.AttachedControl = this.tabControlPoll;
            this.tabItemPoll.CloseButtonBounds = new System.Drawing.Rectangle(0, 0, 0, 0);
            this.tabItemPoll.Name = "tabItemPoll";
            this.tabItemPoll.Text = "tabPoll";
            // 
            // tabControlNetwork
            // 
            this.tabControlNetwork.Controls.Add(this.gbNetwork);
            this.tabControlNetwork.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControlNetwork.Location = new System.Drawing.Point(0, 25);
            this.tabControlNetwork.Name = "tabControlNetwork";
            this.tabControlNetwork.Padding = new System.Windows.Forms.Padding(1);
            this.tabControlNetwork.Size = new System.Drawing.Size(570, 199);
            this.tabControlNetwork.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((int)(((byte)(236)))), ((int)(((byte)(233)))), ((int)(((byte)(215)))));
            this.tabControlNetwork.Style.BackColor2.Color = System.Drawing.Color.White;
            this.tabControlNetwork.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.tabControlNetwork.Style.BorderColor.Color = System.Drawing.Color.FromArgb(((int)(((byte)(172)))), ((int)(((byte)(168)))), ((int)(((byte)(153)))));
            this.tabControlNetwork.Style.BorderSide = ((DevComponents.DotNetBar.eBorderSide)(((DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Right) 
            | DevComponents.DotNetBar.eBorderSide.Bottom)));
            this.tabControlNetwork.Style.GradientAngle = 90;
            this.tabControlNetwork.TabIndex = 1;
            this.tabControlNetwork.TabItem = this.tabItemNetwork;
            // 
            // gbNetwork
            // 
            this.gbNetwork.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gbNetwork.BackColor = System.Drawing.Color.Transparent;
            this.gbNetwork.Controls.Add(this._lbSec);
            this.gbNetwork.Controls.Add(this._txtSlaveWaitTimeOut);
            this.gbNetwork.Controls.Add(this._lbSlaveResponsetimeOut);
            this.gbNetwork.Controls.Add(this._lbMasterWhoIsTimeOut);
            this.gbNetwork.Controls.Add(this._cbTimeOut);
            this.gbNetwork.Location = new System.Drawing.Point(12, 10);
            this.gbNetwork.Name = "gbNetwork";
            this.gbNetwork.Size = new System.Drawing.Size(540, 177);
            this.gbNetwork.TabIndex = 10;
            this.gbNetwork.TabStop = false;
            this.gbNetwork.Text = "gbNetwork";
            // 
            // _lbSec
            // 
            this._lbSec.AutoSize = true;
            this._lbSec.Location = new System.Drawing.Point(369, 86);
            this._lbSec.Name = "_lbSec";
            this._lbSec.Size = new System.Drawing.Size(18, 13);
            this._lbSec.TabIndex = 7;
            this._lbSec.Text = "(s)";
            // 
            // _txtSlaveWaitTimeOut
            // 
            this._txtSlaveWaitTimeOut.Location = new System.Drawing.Point(242, 82);
            this._txtSlaveWaitTimeOut.Name = "_txtSlaveWaitTimeOut";
            this._txtSlaveWaitTimeOut.Size = new System.Drawing.Size(120, 20);
            this._txtSlaveWaitTimeOut.TabIndex = 6;
            // 
            // _lbSlaveResponsetimeOut
            // 
            this._lbSlaveResponsetimeOut.AutoSize = true;
            this._lbSlaveResponsetimeOut.Location = new System.Drawing.Point(12, 86);
            this._lbSlaveResponsetimeOut.Name = "_lbSlaveResponsetimeOut";
            this._lbSlaveResponsetimeOut.Size = new System.Drawing.Size(222, 13);
            this._lbSlaveResponsetimeOut.TabIndex = 5;
            this._lbSlaveResponsetimeOut.Text = "Ping Wait Timeout (Master and slave device):";
            // 
            // _lbMasterWhoIsTimeOut
            // 
            this._lbMasterWhoIsTimeOut.AutoSize = true;
            this._lbMasterWhoIsTimeOut.BackColor = System.Drawing.Color.Transparent;
            this._lbMasterWhoIsTimeOut.Location = new System.Drawing.Point(15, 39);
            this._lbMasterWhoIsTimeOut.Name = "_lbMasterWhoIsTimeOut";
            this._lbMasterWhoIsTimeOut.Size = new System.Drawing.Size(145, 13);
            this._lbMasterWhoIsTimeOut.TabIndex = 4;
            this._lbMasterWhoIsTimeOut.Text = "Who-is Wait Resopnse Time:";
            // 
            // _cbTimeOut
            // 
            this._cbTimeOut.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this._cbTimeOut.FormattingEnabled = true;
            this._cbTimeOut.Location = new System.Drawing.Point(242, 33);
            this._cbTimeOut.Name = "_cbTimeOut";
            this._cbTimeOut.Size = new System.Drawing.Size(121, 21);
            this._cbTimeOut.TabIndex = 3;
            // 
            // tabItemNetwork
            // 
            this.tabItemNetwork.AttachedControl = this.tabControlNetwork;
            this.tabItemNetwork.CloseButtonBounds = new System.Drawing.Rectangle(0, 0, 0, 0);
            this.tabItemNetwork.Name = "tabItemNetwork";
            this.tabItemNetwork.Text = "tabNetwork";
            // 
            // tabControlPanel1
            // 
            this.tabControlPanel1.Controls.Add(this.gbAPDUTimeout);
            this.tabControlPanel1.Controls.Add(this.gbBACnetWritePropertyService);
            this.tabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControlPanel1.Location = new System.Drawing.Point(0, 25);
            this.tabControlPanel1.Name = "tabControlPanel1";
            this.tabControlPanel1.Padding = new System.Windows.Forms.Padding(1);
            this.tabControlPanel1.Size = new System.Drawing.Size(570, 199);
            this.tabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((int)(((byte)(236)))), ((int)(((byte)(233)))), ((int)(((byte)(215)))));
            this.tabControlPanel1.Style.BackColor2.Color = System.Drawing.Color.White;
            this.tabControlPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.tabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(((int)(((byte)(172)))), ((int)(((byte)(168)))), ((int)(((byte)(153)))));
            this.tabControlPanel1.Style.BorderSide = ((DevComponents.DotNetBar.eBorderSide)(((DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Right) 
            | DevComponents.DotNetBar.eBorderSide.Bottom)));
            this.tabControlPanel1.Style.GradientAngle = 90;
            this.tabControlPanel1.TabIndex = 3;
            this.tabControlPanel1.TabItem = this.tabBACnetProtocolSettings;
            // 
            // gbAPDUTimeout
            // 
            this.gbAPDUTimeout.BackColor = System.Drawing.Color.Transparent;
            this.gbAPDUTimeout.Controls.Add(this._numNofRetry);
            this.gbAPDUTimeout.Controls.Add(this._nudconfermTimeout);
            this.gbAPDUTimeout.Controls.Add(this._lbNofRetry);
            this.gbAPDUTimeout.Controls.Add(this._lbconfermTimeout);
            this.gbAPDUTimeout.Location = new System.Drawing.Point(15, 11);
            this.gbAPDUTimeout.Name = "gbAPDUTimeout";
            this.gbAPDUTimeout.Size = new System.Drawing.Size(540, 70);
            this.gbAPDUTimeout.TabIndex = 1;
            this.gbAPDUTimeout.TabStop = false;
            this.gbAPDUTimeout.Text = "gbReadTimeout";
            // 
            // _numNofRetry
            // 
            this._numNofRetry.Location = new System.Drawing.Point(314, 25);
            this._numNofRetry.Maximum = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this._numNofRetry.Name = "_numNofRetry";
            this._numNofRetry.Size = new System.Drawing.Size(51, 20);
            this._numNofRetry.TabIndex = 1;
            this._numNofRetry.Value = new decimal(new int[] {
            3,
            0,
            0,
            0});
            // 
            // _nudconfermTimeout
            // 
            this._nudconfermTimeout.Location = new System.Drawing.Point(143, 25);
            this._nudconfermTimeout.Maximum = new decimal(new int[] {
            60,
            0,
            0,
            0});
            this._nudconfermTimeout.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this._nudconfermTimeout.Name = "_nudconfermTimeout";
            this._nudconfermTimeout.Size = new System.Drawing.Size(51, 20);
            this._nudconfermTimeout.TabIndex = 1;
            this._nudconfermTimeout.Value = new decimal(new int[] {
            3,
            0,
            0,
            0});
            // 
            // _lbNofRetry
            // 
            this._lbNofRetry.AutoSize = true;
            this._lbNofRetry.Location = new System.Drawing.Point(216, 29);
            this._lbNofRetry.Name = "_lbNofRetry";
            this._lbNofRetry.Size = new System.Drawing.Size(82, 13);
            this._lbNofRetry.TabIndex = 0;
            this._lbNofRetry.Text = "Number of retry:";
            // 
            // _lbconfermTimeout
            // 
            this._lbconfermTimeout.AutoSize = true;
            this._lbconfermTimeout.Location = new System.Drawing.Point(15, 29);
            this._lbconfermTimeout.Name = "_lbconfermTimeout";
            this._lbconfermTimeout.Size = new System.Drawing.Size(128, 13);
            this._lbconfermTimeout.TabIndex = 0;
            this._lbconfermTimeout.Text = "Conferm request Timeout:";
            // 
            // gbBACnetWritePropertyService
            // 
            this.gbBACnetWritePropertyService.BackColor = System.Drawing.Color.Transparent;
            this.gbBACnetWritePropertyService.Controls.Add(this._nudWritePriority);
            this.gbBACnetWritePropertyService.Controls.Add(this.lbWritePriority);
            this.gbBACnetWritePropertyService.Location = new System.Drawing.Point(15, 104);
            this.gbBACnetWritePropertyService.Name = "gbBACnetWritePropertyService";
            this.gbBACnetWritePropertyService.Size = new System.Drawing.Size(540, 77);
            this.gbBACnetWritePropertyService.TabIndex = 0;
            this.gbBACnetWritePropertyService.TabStop = false;
            this.gbBACnetWritePropertyService.Text = "gbWritePriority";
            // 
            // _nudWritePriority
            // 
            this._nudWritePriority.Location = new System.Drawing.Point(143, 25);
            this._nudWritePriority.Maximum = new decimal(new int[] {
            16,
            0,
            0,
            0});
            this._nudWritePriority.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this._nudWritePriority.Name = "_nudWritePriority";
            this._nudWritePriority.Size = new System.Drawing.Size(51, 20);
            this._nudWritePriority.TabIndex = 1;
            this._nudWritePriority.Value = new decimal(new int[] {
            8,
            0,
            0,
            0});
            // 
            // lbWritePriority
            // 
            this.lbWritePriority.AutoSize = true;
            this.lbWritePriority.Location = new System.Drawing.Point(15, 29);
            this.lbWritePriority.Name = "lbWritePriority";
            this.lbWritePriority.Size = new System.Drawing.Size(71, 13);
            this.lbWritePriority.TabIndex = 0;
            this.lbWritePriority.Text = "lbWritePriority";
            // 
            // tabBACnetProtocolSettings
            // 
            this.tabBACnetProtocolSettings.AttachedControl = this.tabControlPanel1;
            this.tabBACnetProtocolSettings.CloseButtonBounds = new System.Drawing.Rectangle(0, 0, 0, 0);
            this.tabBACnetProtocolSettings.Name = "tabBACnetProtocolSettings";
            this.tabBACnetProtocolSettings.Text = "tabObjAccess";
            // 
            // btSetDef
            // 
            this.btSetDef.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btSetDef.Location = new System.Drawing.Point(12, 342);
            this.btSetDef.Name = "btSetDef";
            this.btSetDef.Size = new System.Drawing.Size(75, 23);
            this.btSetDef.TabIndex = 3;
            this.btSetDef.Text = "btSetDef";
            this.btSetDef.UseVisualStyleBackColor = true;
            this.btSetDef.Click += new System.EventHandler(this.btSetDef_Click);
            // 
            // btCancel
            // 
            this.btCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btCancel.Location = new System.Drawing.Point(507, 342);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.TabIndex = 9;
            this.btCancel.Text = "btCancel";
            this.btCancel.UseVisualStyleBackColor = true;
            // 
            // btOk
            // 
            this.btOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btOk.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btOk.Location = new System.Drawing.Point(426, 342);
            this.btOk.Name = "btOk";
            this.btOk.Size = new System.Drawing.Size(75, 23);
            this.btOk.TabIndex = 10;
            this.btOk.Text = "btOk";
            this.btOk.UseVisualStyleBackColor = true;
            this.btOk.Click += new System.EventHandler(this.btOk_Click);
            // 
            // panelEx1
            // 
            this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx1.Controls.Add(this.panelEx2);
            this.panelEx1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelEx1.Location = new System.Drawing.Point(0, 0);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new System.Drawing.Size(594, 377);
            this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 12;
            // 
            // panelEx2
            // 
            this.panelEx2.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx2.Controls.Add(this.pictureBox3);
            this.panelEx2.Controls.Add(this.pictureBox2);
            this.panelEx2.Controls.Add(this.pictureBox1);
            this.panelEx2.Controls.Add(this.tabContSettings);
            this.panelEx2.Controls.Add(this.btCancel);
            this.panelEx2.Controls.Add(this.btOk);
            this.panelEx2.Controls.Add(this.btSetDef);
            this.panelEx2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelEx2.Location = new System.Drawing.Point(0, 0);
            this.panelEx2.Name = "panelEx2";
            this.panelEx2.Size = new System.Drawing.Size(594, 377);
            this.panelEx2.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx2.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx2.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx2.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx2.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx2.Style.GradientAngle = 90;
            this.panelEx2.TabIndex = 11;
            // 
            // pictureBox3
            // 
            this.pictureBox3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox3.Image = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources._03_ToolName;
            this.pictureBox3.Location = new System.Drawing.Point(324, 0);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new System.Drawing.Size(270, 75);
            this.pictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox3.TabIndex = 13;
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox2.Image = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources._02_ResizableArea;
            this.pictureBox2.Location = new System.Drawing.Point(202, 0);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(122, 75);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 12;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources._01_Logo;
            this.pictureBox1.Location = new System.Drawing.Point(3, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(200, 75);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 11;
            this.pictureBox1.TabStop = false;
            // 
            // FrmSettings
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(594, 377);
            this.Controls.Add(this.panelEx1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmSettings";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FrmSettings";
            ((System.ComponentModel.ISupportInitialize)(this.tabContSettings)).EndInit();
            this.tabContSettings.ResumeLayout(false);
            this.tabControlPoll.ResumeLayout(false);
            this.gbObjs.ResumeLayout(false);
            this.gbObjs.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._nudObjPoll)).EndInit();
            this.gbDevice.ResumeLayout(false);
            this.gbDevice.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._nudDevPoll)).EndInit();
            this.tabControlNetwork.ResumeLayout(false);
            this.gbNetwork.ResumeLayout(false);
            this.gbNetwork.PerformLayout();
            this.tabControlPanel1.ResumeLayout(false);
            this.gbAPDUTimeout.ResumeLayout(false);
            this.gbAPDUTimeout.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._numNofRetry)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._nudconfermTimeout)).EndInit();
            this.gbBACnetWritePropertyService.ResumeLayout(false);
            this.gbBACnetWritePropertyService.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._nudWritePriority)).EndInit();
            this.panelEx1.ResumeLayout(false);
            this.panelEx2.ResumeLayout(false);
            this.panelEx2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        /// <summary>
        /// Controls created and configured in InitializeComponent; _InitControls adjusts their text
        /// and positions after it runs.
        /// </summary>
        private DevComponents.DotNetBar.TabControl tabContSettings;
        private DevComponents.DotNetBar.TabControlPanel tabControlNetwork;
        private DevComponents.DotNetBar.TabItem tabItemNetwork;
        private DevComponents.DotNetBar.TabControlPanel tabControlPoll;
        private DevComponents.DotNetBar.TabItem tabItemPoll;
        
       
    
        private System.Windows.Forms.Label _lbMasterWhoIsTimeOut;
        /// <summary>
        /// Created in InitializeComponent with DropDownList style, so only the three added entries
        /// can be chosen and SelectedIndex stays in the range 0 to 2 once it is set.
        /// </summary>
        private System.Windows.Forms.ComboBox _cbTimeOut;

        private System.Windows.Forms.Button btCancel;
        private System.Windows.Forms.Button btOk;
        private System.Windows.Forms.GroupBox gbObjs;
        private System.Windows.Forms.Label lbObjPoll;
        private System.Windows.Forms.GroupBox gbDevice;
        private JALBERIO.UI.Controls.NumericUpDown _nudDevPoll;
        private System.Windows.Forms.Label lbDevPoll;
        private System.Windows.Forms.Button btSetDef;
      
        
        private JALBERIO.UI.Controls.NumericUpDown _nudObjPoll;
        private System.Windows.Forms.GroupBox gbNetwork;
        private DevComponents.DotNetBar.PanelEx panelEx1;
        private DevComponents.DotNetBar.PanelEx panelEx2;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.PictureBox pictureBox3;
        private DevComponents.DotNetBar.TabControlPanel tabControlPanel1;
        private System.Windows.Forms.GroupBox gbBACnetWritePropertyService;
        private JALBERIO.UI.Controls.NumericUpDown _nudWritePriority;
        private System.Windows.Forms.Label lbWritePriority;
        private System.Windows.Forms.GroupBox gbAPDUTimeout;
        private JALBERIO.UI.Controls.NumericUpDown _nudconfermTimeout;
        private System.Windows.Forms.Label _lbconfermTimeout;
        private System.Windows.Forms.Label _lbNofRetry;
        private JALBERIO.UI.Controls.NumericUpDown _numNofRetry;
        /// <summary>
        /// Plain text box for the ping wait timeout; it has no range limit and is parsed only when
        /// OK is pressed.
        /// </summary>
        private System.Windows.Forms.TextBox _txtSlaveWaitTimeOut;
        private System.Windows.Forms.Label _lbSlaveResponsetimeOut;
        private DevComponents.DotNetBar.TabItem tabBACnetProtocolSettings;
        private System.Windows.Forms.Label _lbSec;
        #endregion

    }
}
