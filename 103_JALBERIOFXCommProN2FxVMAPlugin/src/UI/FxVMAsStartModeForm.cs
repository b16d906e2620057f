/*
 * Shows a wizard page where the user picks the Open or Close starting position of each actuator
 * before the box-flow test. On load, _Mainform_Load fills the grid from the wizard manager's
 * device list. Devices to be tested get green editable rows. Devices in the manager's KO list get
 * red read-only rows with an error note. Go writes each green row's choice into the device's
 * "StartingMode" input and its BoxFlowTestParams, then OnNext checks the Open/Close balance before
 * closing. Every exit stores a PageResult in _wizardPageResult, which the caller reads through
 * WizardPageResult once the form has closed.
 */
#region Import namespaces

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Resources;

using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.FxVMAPlugin;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;

#endregion

namespace JALBERIO.FxCommProN2.FxVMAPlugin.UI
{
    #region FxVMAStartModeForm

    /* DESCRIPTION :
    This is the form to set the init position of the actuator before starting the Test operation */

    public class FxVMAsStartModeForm : Form
    {
        #region Private Costants

        /// <summary>
        /// Column indexes into _dataGridViewStartPos. The order must match the columns added in
        /// InitializeComponent (Device, DevAddr, DevBoxFlowStartMode, notes). _btnGo_Click,
        /// _btnAternatePosition_Click and _CheckMandatory use the literal indexes 1 and 2 for the
        /// same address and starting-mode columns.
        /// </summary>
        private enum eColumnHeader
        { 
            Device,
            DevAddr,
            DevBoxFlowStartMode,
            Note
        }

        #endregion

        #region Private fields

        /// <summary>
        /// Localized warning texts that _CheckMandatory shows when the chosen positions are too
        /// one-sided. They are loaded in _InitializeControls.
        /// </summary>
        private string _ML_AllClose;
        private string _ML_AllOpen;

        private System.Resources.ResourceManager _rsm; // Resource Manager used for internationalization support

        private FxVMAWizardManager _wizardManager; //reference to the wizard manager

        /* Visual Elements (Controls) : */
        protected Button btnMainCanc;
        private IContainer components;
        protected Button btnMainNext;
        protected Label lblMainDescription;
        protected Label lblLogo;
        protected Label lblMainTitle;
        protected Button _btnBack;
        protected Panel panel1;
        protected Button _btnGo;
        protected Button _btnCancel;
        private DataGridView _dataGridViewStartPos;
        private Button _btnAlternatePosition;
        private Button _btnGetLastResult;

        /// <summary>
        /// Outcome of the page, read by the caller through WizardPageResult. The main constructor
        /// starts it at eCancel and each button path overwrites it.
        /// </summary>
        protected PageResult _wizardPageResult;

        private DataGridViewTextBoxColumn Device;
        private DataGridViewTextBoxColumn DevAddr;
        private DataGridViewComboBoxColumn DevBoxFlowStartMode;
        private DataGridViewTextBoxColumn notes;

        #endregion

        #region Public constructors

        /// <summary>
        /// Builds the controls only. No wizard manager, resource manager or Load handler is set, so
        /// nothing fills the grid.
        /// </summary>
        public FxVMAsStartModeForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// FxVMAStartModeForm constructor
        /// </summary>
        /// <param name="p">wizard manager</param>
        /// <param name="rsm">resource manager</param>
        public FxVMAsStartModeForm(FxVMAWizardManager p,  ResourceManager rsm)
        {
            InitializeComponent();

            _rsm = rsm;
            _wizardManager = p;
            // Stays eCancel unless a button handler sets another result, so closing the form by
            // any other route reports a cancel.
            _wizardPageResult = PageResult.eCancel;

            // The designer creates these three buttons disabled. They are enabled here, and
            // _Mainform_Load later sets _btnGo again from whether any device is to be tested.
            _btnGo.Enabled = true;
            _btnCancel.Enabled = true;
            _btnBack.Enabled = true;

            // The grid is filled on Load, not in the constructor, after _InitializeControls has
            // set the localized headers and turned off the new-row placeholder.
            this.Load += new EventHandler(this._Mainform_Load);
            _InitializeControls();

        }

        #endregion

        #region Costructor event handling methods

        /// <summary>
        /// Manage the Page Loaded Event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
   
        private void _Mainform_Load(object sender, EventArgs e)
        {
            // Builds one grid row per distinct N2 address, in the order the wizard manager returns
            // its devices. goEnabled becomes true only if at least one row belongs to a device to
            // be tested. At the end it gates the Alternate, Go and Get-last-result buttons.
            int rowIndex = 0;
            bool bFound;
            string[] itemsList;

            DataGridViewRow rowInfo;
            DataGridViewComboBoxCell comboBoxCellInfo;
            IFxDevice localDevice;
            bool goEnabled = false;
            string message = string.Empty;

            // Clears rows left from an earlier load, so loading again does not duplicate them.
            this._dataGridViewStartPos.Rows.Clear();
          
            foreach (IFxVMADeviceData vmaDevice in _wizardManager.IFxVMADeviceDatas())
            {
                localDevice = vmaDevice.IN2Device;
                bFound = false;
                //Check if the corrent device was already added to the list
                foreach (DataGridViewRow viewRow in this._dataGridViewStartPos.Rows)
                {
                    // Duplicates are found by comparing the address cell's text with the device's
                    // N2Address. Only devices that already produced a row block later ones, so a
                    // device that got no row leaves its address free.
                    DataGridViewTextBoxCell addr = (DataGridViewTextBoxCell)viewRow.Cells[(int)eColumnHeader.DevAddr];
                    if (addr.Value != null)
                    {
                        if(addr.Value.ToString().Equals(((IN2Device)localDevice).N2Address))
                        {
                            bFound = true;
                            break;
                        }
                    }
                }
                if (bFound)
                {
                    continue;
                }
                // A device to be tested gets a green editable row. Its combo is preset from the
                // first box-flow test object's current StartingMode.
                if (vmaDevice.ToBeTested)
                {
                    goEnabled =true;
                    rowIndex = _dataGridViewStartPos.Rows.Add();
                    rowInfo = _dataGridViewStartPos.Rows[rowIndex];

                    rowInfo.Cells[(int)eColumnHeader.Device].Style.ForeColor = Color.Green;
                    rowInfo.Cells[(int)eColumnHeader.DevAddr].Style.ForeColor = Color.Green;
                    rowInfo.Cells[(int)eColumnHeader.Note].Style.ForeColor = Color.Green;

                    rowInfo.Cells[(int)eColumnHeader.Device].Value = ((IN2Device)localDevice).Name;

                    rowInfo.Cells[(int)eColumnHeader.DevAddr].Value = ((IN2Device)localDevice).N2Address;

                    comboBoxCellInfo = rowInfo.Cells[(int)eColumnHeader.DevBoxFlowStartMode] as DataGridViewComboBoxCell;
                    comboBoxCellInfo.Style.ForeColor = Color.Green;

                    comboBoxCellInfo.Items.Clear();
                    // The combo holds the enum names as strings. The Go, Alternate and balance
                    // code all compare against these same ToString() texts.
                    itemsList = new string[]{ActuatorStartingMode.Open.ToString(), ActuatorStartingMode.Close.ToString()};

                    comboBoxCellInfo.Items.AddRange(itemsList);
                    comboBoxCellInfo.Value = vmaDevice.IBoxFlowTestObjects[0].BoxFlowTestParams.StartingMode.ToString();
                }
                else
                {
                    // An untested device appears only if the manager's KO list holds an entry
                    // whose IN2Device equals this one. Any other untested device gets no row.
                    bFound = false;
                    foreach (IFxVMADeviceData device in _wizardManager.KOfxVmaDevList())
                    {
                        if (vmaDevice.IN2Device.Equals(device.IN2Device))
                        {
                            bFound = true;
                            break;
                        }
                    }
                    if (bFound)
                    {
                        rowIndex = _dataGridViewStartPos.Rows.Add();
                        rowInfo = _dataGridViewStartPos.Rows[rowIndex];

                        rowInfo.Cells[(int)eColumnHeader.Device].Style.ForeColor = Color.Red;
                        rowInfo.Cells[(int)eColumnHeader.DevAddr].Style.ForeColor = Color.Red;
                        rowInfo.Cells[(int)eColumnHeader.Note].Style.ForeColor = Color.Red;

                        rowInfo.Cells[(int)eColumnHeader.Device].Value = ((IN2Device)localDevice).Name;
                        rowInfo.Cells[(int)eColumnHeader.DevAddr].Value = ((IN2Device)localDevice).N2Address;
           
                        comboBoxCellInfo = rowInfo.Cells[(int)eColumnHeader.DevBoxFlowStartMode] as DataGridViewComboBoxCell;
                        comboBoxCellInfo.Style.ForeColor = Color.Red;

                        comboBoxCellInfo.Items.Clear();
                        itemsList = new string[] { ActuatorStartingMode.Open.ToString(), ActuatorStartingMode.Close.ToString() };

                        comboBoxCellInfo.Items.AddRange(itemsList);
                        // Unlike the green branch, the preset here falls back to Open when the
                        // device has no box-flow test objects.
                        if (vmaDevice.IBoxFlowTestObjects.Count > 0)
                        {
                            comboBoxCellInfo.Value = vmaDevice.IBoxFlowTestObjects[0].BoxFlowTestParams.StartingMode.ToString();
                        }
                        else
                        {
                            comboBoxCellInfo.Value = ActuatorStartingMode.Open.ToString();
                        }
                        // Read-only marks a red row. _btnAternatePosition_Click and
                        // _CheckMandatory skip rows whose starting-mode cell is read-only.
                        comboBoxCellInfo.ReadOnly = true;

                        // The note comes from the first error message whose address matches this
                        // device's N2Address. message is then used as a key for the resource
                        // lookup.
                        message = string.Empty;
                        foreach (ErrorMessage notes in _wizardManager.ErrorMessages)
                        {
                            if(notes.address.Equals(((IN2Device)localDevice).N2Address))
                            {
                                message = notes.mess;
                                break;
                            }
                        }

                        rowInfo.Cells[(int)eColumnHeader.Note].Value = FxVMAUtils.GetGenericConstFromResx(_rsm, message);
                    }
                }
            }
            this._btnAlternatePosition.Enabled = goEnabled;
            this._btnGo.Enabled = goEnabled;
            this._btnGetLastResult.Enabled = goEnabled;
        }

      
        #endregion

        #region Event handling methods

        /// <summary>
        /// Manage the Go Event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>

        private void _btnGo_Click(object sender, EventArgs e)
        {
            // For each grid row, finds the first manager device with the row's address. Rows that
            // map to untested devices are left untouched. found turns true once a tested row's
            // choice has been written.
            bool found = false;
            foreach(DataGridViewRow dataViewRow in this._dataGridViewStartPos.Rows)
            {
                foreach (IFxVMADeviceData vmaDevice in _wizardManager.IFxVMADeviceDatas())
                {
                    // Cells[1] is the address column. Calling ToString() here relies on every row
                    // having a value, which holds because AllowUserToAddRows is off.
                    if (((IN2Device)vmaDevice.IN2Device).N2Address.Equals(dataViewRow.Cells[1].Value.ToString()))
                    {
                        if(!vmaDevice.ToBeTested)
                        {
                            break;
                        }
                        found = true;
                        foreach (IFxCustomNetworkItem item in vmaDevice.IBoxFlowTestObjects[0].Inputs)
                        {
                            if(item.Item.Name.Equals("StartingMode"))
                            {
                                // The device input named "StartingMode" receives 0 for Open and 1
                                // for Close. BoxFlowTestParams is then given the same choice, so
                                // both hold the same position.
                                item.Item.Value = item.Item.Type.CreateValue(((DataGridViewComboBoxCell)(dataViewRow.Cells[2])).Value.ToString().Equals(ActuatorStartingMode.Open.ToString()) ? 0 : 1);
                                break;
                            }
                        }
                        vmaDevice.IBoxFlowTestObjects[0].BoxFlowTestParams.StartingMode = ((DataGridViewComboBoxCell)(dataViewRow.Cells[2])).Value.ToString().Equals(ActuatorStartingMode.Open.ToString()) ? ActuatorStartingMode.Open : ActuatorStartingMode.Close;
                        break  ;
                    }
                }
            }
            // The choices are written before OnNext runs its balance check. If that check fails,
            // the form stays open but the devices already hold the new positions.
            if(found)
            {
                this.OnNext();
                return;
            }
            MessageBox.Show("There are not tested devices!");
        }

        /// <summary>
        /// Manage the Back Event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>

        private void _btnMainBack_Click(object sender, EventArgs e)
        {
           
            this.OnBack();
        }

        /// <summary>
        /// Manage the Cancel Event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>

        private void _btnCancel_Click(object sender, EventArgs e)
        {
            this.OnCancel();
        }

        /// <summary>
        /// Assigns Open, Close, Open, and so on to the editable rows in grid order. Read-only rows
        /// are skipped and do not advance the sequence. Example: rows green, red, green, green
        /// become Open, unchanged, Close, Open.
        /// </summary>
        private void _btnAternatePosition_Click(object sender, EventArgs e)
        {
            string curPos = ActuatorStartingMode.Open.ToString();
            foreach (DataGridViewRow dataViewRow in this._dataGridViewStartPos.Rows)
            {
                if (!dataViewRow.Cells[2].ReadOnly)
                {
                    dataViewRow.Cells[2].Value = curPos;
                    curPos = (curPos.Equals(ActuatorStartingMode.Open.ToString())) ? ActuatorStartingMode.Close.ToString() : ActuatorStartingMode.Open.ToString();
                }
            }
        }

        /// <summary>
        /// Records eResult before closing, so the caller can tell this exit apart from the
        /// navigation buttons.
        /// </summary>
        private void _btnGetLastResult_Click(object sender, EventArgs e)
        {
            _wizardPageResult = PageResult.eResult;
            this.Close();
        }

        #endregion

        /// <summary>
        /// Closes only when _CheckMandatory passes. Otherwise the warning has been shown and the
        /// form stays open so the user can change positions.
        /// </summary>
        public virtual void OnNext() // viene associato al pulsante
        {
            if (this._CheckMandatory())
            {
                this.Close();
                _wizardPageResult = PageResult.eNext;
            }
        }

        /// <summary>
        /// Closes and records eBack. Like OnNext and OnCancel it is virtual, so a derived form can
        /// change the navigation.
        /// </summary>
        public virtual void OnBack() // viene associato al pulsante
        {
            this.Close();
            _wizardPageResult = PageResult.eBack;
        }

        public virtual void OnCancel() // viene associato al pulsante
        {
            this.Close();
            _wizardPageResult = PageResult.eCancel;
        }

        #region Public Reference Handling

        public PageResult WizardPageResult
        {
            get { return _wizardPageResult; }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Manage separately the initialization of controls's properties
        /// </summary>

        private void _InitializeControls() 
        {
            // Sets the form caption, button texts and grid headers from the resource manager. This
            // runs inside the constructor, so _rsm must already be assigned.
            FxVMAUtils.SetFormTextFromResx(_rsm, (Form)this);

            _btnBack.Text = FxVMAUtils.GetGenericConstFromResx(_rsm, _btnBack.Name);
            _btnCancel.Text = FxVMAUtils.GetGenericConstFromResx(_rsm, _btnCancel.Name);
            _btnGo.Text = FxVMAUtils.GetGenericConstFromResx(_rsm, _btnGo.Name);
            _btnAlternatePosition.Text = FxVMAUtils.GetFormConstFromResx(_rsm, (Form)this, "_BTNALTERNATEPOSITION");
            _btnGetLastResult.Text = FxVMAUtils.GetFormConstFromResx(_rsm, (Form)this, "_BTNGETLASTRESULT");

            _dataGridViewStartPos.Columns[(int)eColumnHeader.Device].HeaderText = FxVMAUtils.GetFormConstFromResx(_rsm, (Form)this, "_COLUMN_DEVICE");
            _dataGridViewStartPos.Columns[(int)eColumnHeader.DevAddr].HeaderText = FxVMAUtils.GetFormConstFromResx(_rsm, (Form)this, "_COLUMN_DEVICE_ADDRESS");
            _dataGridViewStartPos.Columns[(int)eColumnHeader.DevBoxFlowStartMode].HeaderText = FxVMAUtils.GetFormConstFromResx(_rsm, (Form)this, "_COLUMN_STARTING_MODE");
            _dataGridViewStartPos.Columns[(int)eColumnHeader.Note].HeaderText = FxVMAUtils.GetFormConstFromResx(_rsm, (Form)this, "_COLUMN_STARTING_NOTE");

            // Without this, the grid shows an empty new-row placeholder whose cells hold null. The
            // loops in _btnGo_Click and _CheckMandatory call Value.ToString() on every row and
            // would fail on that placeholder.
            _dataGridViewStartPos.AllowUserToAddRows = false; 

            // The keys are upper-cased like the other form keys looked up above.
            _ML_AllClose = FxVMAUtils.GetFormConstFromResx(_rsm, (Form)this, "_ML_AllClose".ToUpper());
            _ML_AllOpen = FxVMAUtils.GetFormConstFromResx(_rsm, (Form)this, "_ML_AllOpen".ToUpper());
        }

        /// <summary>
        /// Returns true when fewer than two rows are editable. Otherwise each of the two positions
        /// must cover at least 20% of the editable rows, computed as integer percentages.
        /// </summary>
        private bool _CheckMandatory()
        {
            bool bCheckResult = true;

            int closePosition = 0;
            int openPosition = 0;
            int tot = 0;
            int count = 0;

            foreach (DataGridViewRow dataViewRow in this._dataGridViewStartPos.Rows)
            {
                if (!dataViewRow.Cells[2].ReadOnly)
                {
                    count++;
                }
            }
            if(count > 1)
            {
                foreach (DataGridViewRow dataViewRow in this._dataGridViewStartPos.Rows)
                {
                    if (!dataViewRow.Cells[2].ReadOnly)
                    {
                        // openPosition counts rows set to Close and closePosition counts the rest.
                        // A low closePosition therefore means almost every row is Close, which is
                        // why that case shows _ML_AllClose.
                        if (dataViewRow.Cells[2].Value.ToString().Equals(ActuatorStartingMode.Close.ToString()))
                        {
                            openPosition++;
                        }
                        else
                        {
                            closePosition++;
                        }
                        tot++;
                    }
                }
                // Example: six editable rows, five Close and one Open, give openPosition 5 and
                // closePosition 1. In integer division 100*1/6 is 16, below 20, so the check fails
                // with _ML_AllClose. With five rows and one Open, 100*1/5 is 20 and the check
                // passes. tot equals count here, which is above 1, so the division is never by
                // zero.
                bCheckResult = (100 * closePosition/ tot) < 20 || (100 * openPosition/ tot) < 20 ? false : true;
                if (!bCheckResult)
                {
                    string msg = string.Empty;
                    if ((100 * closePosition / tot) < 20)
                    {
                        msg = _ML_AllClose;
                    }
                    else
                    {
                        msg = _ML_AllOpen;
                    }
                    MessageBox.Show(msg, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
            return bCheckResult;
        }

        #endregion

        #region Protected Visual Elements Access

        /* In order to increase flexibility and improve the access to the form from inside derived classes
        it is possible to access to the form itself for eventually getting infos or adding controls: */

        protected FxVMAWizardManager IN2ClientPlugin
        { get { return _wizardManager; } }

        /// <summary>
        /// Expose the Button back
        /// </summary>
        protected Button ButtonBack
        { get { return _btnBack; } }

        /// <summary>
        /// Expose the Button cancel
        /// </summary>
        protected Button ButtonCancel
        { get { return _btnCancel; } }

        /// <summary>
        /// Expose the Button Next
        /// </summary>
        protected Button ButtonNext
        { get { return _btnGo; } }

        #endregion

        #region CheckboxUI

        private void _dataGridViewStartPos_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {

        }

        #endregion

        #region Visual Component Designer generated code

        /// <summary>
        /// Disposes the component container when it exists, then lets the base form release its
        /// controls.
        /// </summary>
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
        /// Designer layout. The column order added to _dataGridViewStartPos defines the indexes in
        /// eColumnHeader. _btnBack, _btnGo and _btnCancel start disabled here and are enabled by
        /// the main constructor.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnMainCanc = new System.Windows.Forms.Button();
            this.btnMainNext = new System.Windows.Forms.Button();
            this.lblMainDescription = new System.Windows.Forms.Label();
            this.lblLogo = new System.Windows.Forms.Label();
            this.lblMainTitle = new System.Windows.Forms.Label();
            this._btnBack = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this._btnGetLastResult = new System.Windows.Forms.Button();
            this._btnAlternatePosition = new System.Windows.Forms.Button();
            this._dataGridViewStartPos = new System.Windows.Forms.DataGridView();
            this.Device = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DevAddr = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DevBoxFlowStartMode = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.notes = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this._btnGo = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._dataGridViewStartPos)).BeginInit();
            this.SuspendLayout();
            // 
            // btnMainCanc
            // 
            this.btnMainCanc.Location = new System.Drawing.Point(0, 0);
            this.btnMainCanc.Name = "btnMainCanc";
            this.btnMainCanc.Size = new System.Drawing.Size(75, 23);
            this.btnMainCanc.TabIndex = 9;
            // 
            // btnMainNext
            // 
            this.btnMainNext.Location = new System.Drawing.Point(0, 0);
            this.btnMainNext.Name = "btnMainNext";
            this.btnMainNext.Size = new System.Drawing.Size(75, 23);
            this.btnMainNext.TabIndex = 8;
            // 
            // lblMainDescription
            // 
            this.lblMainDescription.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.lblMainDescription.Location = new System.Drawing.Point(0, 1);
            this.lblMainDescription.Name = "lblMainDescription";
            this.lblMainDescription.Size = new System.Drawing.Size(571, 60);
            this.lblMainDescription.TabIndex = 3;
            this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Example Building Systems Ltd 2003..2008\r\n  All rights" +
                " reserved";
            // 
            // lblLogo
            // 
            this.lblLogo.ImageAlign = System.Drawing.ContentAlignment.TopLeft;
            this.lblLogo.Location = new System.Drawing.Point(0, 62);
            this.lblLogo.Name = "lblLogo";
            this.lblLogo.Size = new System.Drawing.Size(235, 260);
            this.lblLogo.TabIndex = 4;
            // 
            // lblMainTitle
            // 
            this.lblMainTitle.AutoSize = true;
            this.lblMainTitle.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.lblMainTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMainTitle.Location = new System.Drawing.Point(-1, 9);
            this.lblMainTitle.Name = "lblMainTitle";
            this.lblMainTitle.Size = new System.Drawing.Size(148, 13);
            this.lblMainTitle.TabIndex = 5;
            this.lblMainTitle.Text = "  FXVMA - Box Flow Test";
            // 
            // _btnBack
            // 
            this._btnBack.Enabled = false;
            this._btnBack.Location = new System.Drawing.Point(330, 331);
            this._btnBack.Name = "_btnBack";
            this._btnBack.Size = new System.Drawing.Size(75, 23);
            this._btnBack.TabIndex = 6;
            this._btnBack.Text = "< Back";
            this._btnBack.UseVisualStyleBackColor = true;
            this._btnBack.Click += new System.EventHandler(_btnMainBack_Click);
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this._btnGetLastResult);
            this.panel1.Controls.Add(this._btnAlternatePosition);
            this.panel1.Controls.Add(this._dataGridViewStartPos);
            this.panel1.Location = new System.Drawing.Point(0, 62);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(571, 259);
            this.panel1.TabIndex = 7;
            // 
            // _btnGetLastResult
            // 
            this._btnGetLastResult.Location = new System.Drawing.Point(427, 231);
            this._btnGetLastResult.Name = "_btnGetLastResult";
            this._btnGetLastResult.Size = new System.Drawing.Size(139, 23);
            this._btnGetLastResult.TabIndex = 2;
            this._btnGetLastResult.Text = "Get the last test result";
            this._btnGetLastResult.UseVisualStyleBackColor = true;
            this._btnGetLastResult.Click += new System.EventHandler(_btnGetLastResult_Click);
            // 
            // _btnAlternatePosition
            // 
            this._btnAlternatePosition.Location = new System.Drawing.Point(11, 231);
            this._btnAlternatePosition.Name = "_btnAlternatePosition";
            this._btnAlternatePosition.Size = new System.Drawing.Size(139, 23);
            this._btnAlternatePosition.TabIndex = 1;
            this._btnAlternatePosition.Text = "Alternate starting position";
            this._btnAlternatePosition.UseVisualStyleBackColor = true;
            this._btnAlternatePosition.Click += new System.EventHandler(_btnAternatePosition_Click);
            // 
            // _dataGridViewStartPos
            // 
            this._dataGridViewStartPos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this._dataGridViewStartPos.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Device,
            this.DevAddr,
            this.DevBoxFlowStartMode,
            this.notes});
            this._dataGridViewStartPos.Location = new System.Drawing.Point(11, 13);
            this._dataGridViewStartPos.Name = "_dataGridViewStartPos";
            this._dataGridViewStartPos.RowHeadersVisible = false;
            this._dataGridViewStartPos.Size = new System.Drawing.Size(555, 215);
            this._dataGridViewStartPos.TabIndex = 0;
            this._dataGridViewStartPos.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this._dataGridViewStartPos_CellContentClick);
            // 
            // Device
            // 
            this.Device.HeaderText = "Device";
            this.Device.Name = "Device";
            this.Device.ReadOnly = true;
            // 
            // DevAddr
            // 
            this.DevAddr.HeaderText = "Address";
            this.DevAddr.Name = "DevAddr";
            this.DevAddr.ReadOnly = true;
            this.DevAddr.Width = 50;
            // 
            // DevBoxFlowStartMode
            // 
            this.DevBoxFlowStartMode.HeaderText = "Starting Mode";
            this.DevBoxFlowStartMode.Name = "DevBoxFlowStartMode";
            this.DevBoxFlowStartMode.Width = 110;
            // 
            // notes
            // 
            this.notes.HeaderText = "Note";
            this.notes.Name = "notes";
            this.notes.ReadOnly = true;
            this.notes.Width = 275;
            // 
            // _btnGo
            // 
            this._btnGo.Enabled = false;
            this._btnGo.Location = new System.Drawing.Point(411, 331);
            this._btnGo.Name = "_btnGo";
            this._btnGo.Size = new System.Drawing.Size(75, 23);
            this._btnGo.TabIndex = 6;
            this._btnGo.Text = "Next >";
            this._btnGo.UseVisualStyleBackColor = true;
            this._btnGo.Click += new System.EventHandler(this._btnGo_Click);
            // 
            // _btnCancel
            // 
            this._btnCancel.Enabled = false;
            this._btnCancel.Location = new System.Drawing.Point(492, 331);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 6;
            this._btnCancel.Text = "Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // FxVMAsStartModeForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.ClientSize = new System.Drawing.Size(571, 366);
            this.ControlBox = false;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this._btnCancel);
            this.Controls.Add(this._btnGo);
            this.Controls.Add(this._btnBack);
            this.Controls.Add(this.lblMainTitle);
            this.Controls.Add(this.lblLogo);
            this.Controls.Add(this.lblMainDescription);
            this.Controls.Add(this.btnMainNext);
            this.Controls.Add(this.btnMainCanc);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "FxVMAsStartModeForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FXVMA Plugin";
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this._dataGridViewStartPos)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        #endregion
    }

    #endregion
}
