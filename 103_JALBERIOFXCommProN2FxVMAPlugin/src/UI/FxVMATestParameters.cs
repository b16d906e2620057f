/*
 * Two wizard pages for a box flow test plugin, each closing itself and reporting Next, Back or
 * Cancel through WizardPageResult. The parameter page reads test settings from every device marked
 * ToBeTested on the wizard manager and shows an estimated duration. It writes the estimate and
 * step count back to the manager as the user edits. On Next it pushes the chosen values into each
 * tested device's first box flow test object. Texts come from the ResourceManager given to the
 * constructor, so only the two-argument constructors produce a usable page.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Resources;
using JALBERIO.FXCommProN2.FxVMAPlugin;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.UI
{
    /// <summary>
    /// Parameter page: test type, step count and stroke time in, estimated duration out; the
    /// estimate is recomputed from the combo and text box change events once loading is done.
    /// </summary>
    public class FxVMAsTestParamsForm : System.Windows.Forms.Form
    {
        #region Private Fields
        private ResourceManager _rsm;
        private FxVMAWizardManager _wizardManager;
        /// <summary>
        /// Starts as eCancel in the full constructor, so a page closed without OnNext or OnBack
        /// reads as a cancel.
        /// </summary>
        protected PageResult _wizardPageResult;

        /// <summary>
        /// Guards _CalculateEstimatedTime: setting combo indexes and text during construction and
        /// Load raises change events, and those must not compute from half-filled controls.
        /// </summary>
        private bool _isInizialized = false;
        /// <summary>
        /// Settling time taken from the last tested device visited in Load; it is multiplied by the
        /// step count in the estimate.
        /// </summary>
        private int _settlingTime = 0;
        #endregion

        #region Form controls
        protected System.Windows.Forms.Button btnMainCanc;
        protected System.Windows.Forms.Button btnMainNext;
        protected System.Windows.Forms.Label lblMainDescription;
        protected System.Windows.Forms.Label lblLogo;
        protected System.Windows.Forms.Label lblMainTitle;
        protected System.Windows.Forms.Button _btnBack;
        protected System.Windows.Forms.Panel panel1;
        protected System.Windows.Forms.Button _btnGo;
        protected System.Windows.Forms.Button _btnCancel;
        private System.Windows.Forms.TextBox _txtTestStrokeTime;
        private System.Windows.Forms.ComboBox _cmbTestSteps;
        private System.Windows.Forms.ComboBox _cmbTestType;
        private System.Windows.Forms.Label _lbEstimateDuration;
        private System.Windows.Forms.Label _lbStroketime;
        private System.Windows.Forms.Label _lbTestSteps;
        private System.Windows.Forms.Label _lbTestType;
        private System.Windows.Forms.TextBox _txtEstimatedTestDuration;
        #endregion

        #region ctor-dtor
        /// <summary>
        /// Leaves the resource manager and wizard manager null, attaches no Load handler, and keeps
        /// the designer's disabled Go, Cancel and Back buttons.
        /// </summary>
        public FxVMAsTestParamsForm()
        {
            InitializeComponent();
        }

        public FxVMAsTestParamsForm(FxVMAWizardManager p, ResourceManager rsm)
        {

            InitializeComponent();

            _rsm = rsm;
            _wizardManager = p;

            // The designer creates the navigation buttons disabled; this constructor enables them.
            _wizardPageResult = PageResult.eCancel;
            _btnGo.Enabled = true;
            _btnCancel.Enabled = true;
            _btnBack.Enabled = true;

            // Load, not the constructor, reads device data, so device values are read when the
            // form is shown rather than when it is built.
            this.Load+=new EventHandler(_Mainform_Load);

            // Initialize static form controls
            _initializeControls();

        }
        #endregion

        #region Event Handlers
        /// <summary>
        /// Seeds the controls from the tested devices: the largest TestSteps, the largest
        /// EffStrokeTime as a whole number, and the last device's hysteresis type and settling
        /// time. With no tested device, steps and stroke stay 0.
        /// </summary>
        private void _Mainform_Load(object sender, EventArgs e)
        {

            int maxSteps = 0;
            int refLongestStrokeTime = 0;
            int longestStroke = 0;
            foreach (IFxVMADeviceData device in this._wizardManager.IFxVMADeviceDatas())
            {
                if (device.ToBeTested)
                {
                    // Index 0 is one-way and 1 is two-way, matching the item order built in
                    // _initializeControls; each tested device overwrites this, so the last one
                    // wins.
                    this._cmbTestType.SelectedIndex = device.IBoxFlowTestObjects[0].BoxFlowTestParams.TestHysteresis == TestHysteresis.eOneWay ? 0 : 1;
                    maxSteps = device.IBoxFlowTestObjects[0].BoxFlowTestParams.TestSteps > maxSteps ? device.IBoxFlowTestObjects[0].BoxFlowTestParams.TestSteps : maxSteps;
                    refLongestStrokeTime = (int) Convert.ToInt32(device.IBoxFlowTestObjects[0].BoxFlowTestParams.EffStrokeTime);
                    longestStroke = longestStroke < refLongestStrokeTime ? refLongestStrokeTime : longestStroke;
                    this._settlingTime = device.IBoxFlowTestObjects[0].BoxFlowTestParams.SettlingTime;

                }

            }
            // Matched against the string items "2" to "10".
            this._cmbTestSteps.SelectedItem = maxSteps.ToString();
            this._txtTestStrokeTime.Text = longestStroke.ToString();
            // The flag is set only after every control is filled, then one explicit estimate is
            // run.
            this._isInizialized = true;
            this._CalculateEstimatedTime();
            
        }

        private void _txtTestStrokeTime_TextChanged(object sender, EventArgs e)
        {
            _CalculateEstimatedTime();
        }

        /// <summary>
        /// Copies the page values into each tested device twice: into the matching named network
        /// inputs and into BoxFlowTestParams. The page then closes as Next.
        /// </summary>
        private void _btnGo_Click(object sender, EventArgs e)
        {
            foreach (IFxVMADeviceData device in this._wizardManager.IFxVMADeviceDatas())
            {
                if (device.ToBeTested)
                {
                    // Inputs whose name matches none of the three cases are left unchanged.
                    foreach (IFxCustomNetworkItem item in device.IBoxFlowTestObjects[0].Inputs)
                    {
                        switch (item.Item.Name)
                        {
                            case "TestStrokeTime":
                                item.Item.Value = item.Item.Type.CreateValue(Convert.ToSingle(this._txtTestStrokeTime.Text)); break;
                            case "StepsRequired":
                                item.Item.Value = item.Item.Type.CreateValue(Convert.ToInt32(this._cmbTestSteps.SelectedItem)); break;
                            case "TestHysteresis":
                                // Any index other than 0 is written as 1, so the input only ever
                                // receives 0 or 1.
                                int index = this._cmbTestType.SelectedIndex != 0 ? 1 : 0;
                                item.Item.Value = item.Item.Type.CreateValue(index); break;
                        }
                    }
                    device.IBoxFlowTestObjects[0].BoxFlowTestParams.TestSteps = Convert.ToInt32(this._cmbTestSteps.SelectedItem);
                    device.IBoxFlowTestObjects[0].BoxFlowTestParams.TestStrokeTime = Convert.ToSingle(this._txtTestStrokeTime.Text);
                    device.IBoxFlowTestObjects[0].BoxFlowTestParams.TestHysteresis = this._cmbTestType.SelectedIndex == 0 ? TestHysteresis.eOneWay : TestHysteresis.eTwoWays;
                }
            }

            this.OnNext();
        }

        private void _btnMainBack_Click(object sender, EventArgs e)
        {
            OnBack();
        }

        private void _btnCancel_Click(object sender, EventArgs e)
        {
            OnCancel();
        }

        private void _cmbTestType_SelectedIndexChanged(object sender, EventArgs e)
        {
            _CalculateEstimatedTime();
        }
        private void _cmbTestSteps_SelectedIndexChanged(object sender, EventArgs e)
        {
            _CalculateEstimatedTime();
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Closes first and then records the result; the caller reads WizardPageResult once the
        /// form has closed.
        /// </summary>
        public virtual void OnNext()
        {
            this.Close();
            _wizardPageResult = PageResult.eNext;
        }

        public virtual void OnBack()
        {
            this.Close();
            _wizardPageResult = PageResult.eBack;
        }

        public virtual void OnCancel()
        {
            this.Close();
            _wizardPageResult = PageResult.eCancel;
        }

        public PageResult WizardPageResult
        {
            get
            {
                return _wizardPageResult;
            }
        }

        #endregion

        #region Protected methods

        /// <summary>
        /// Initialize all static controls
        /// </summary>
        private void _initializeControls()
        {
            // All labels
            FxVMAUtils.SetFormTextFromResx(this._rsm, this);

            // All buttons            
            _btnBack.Text = FxVMAUtils.GetGenericConstFromResx(this._rsm, _btnBack.Name);
            _btnCancel.Text = FxVMAUtils.GetGenericConstFromResx(this._rsm, _btnCancel.Name);
            _btnGo.Text = FxVMAUtils.GetGenericConstFromResx(this._rsm, _btnGo.Name);

            // Parameter labels
            FxVMAUtils.SetFormControlTextFromResx(this._rsm, this, this._lbTestType);
            FxVMAUtils.SetFormControlTextFromResx(this._rsm, this, this._lbTestSteps);
            FxVMAUtils.SetFormControlTextFromResx(this._rsm, this, this._lbStroketime);
            FxVMAUtils.SetFormControlTextFromResx(this._rsm, this, this._lbEstimateDuration);


            // DropDownList keeps the combo text always equal to one of the items, which lets the
            // estimate parse it directly.
            this._cmbTestType.DropDownStyle = ComboBoxStyle.DropDownList;
            this._cmbTestType.Items.Clear();
            string[] testTypeArray = new string[] { 
                FxVMAUtils.GetGenericConstFromResx(this._rsm, "ONE_WAY_TEST"),
                FxVMAUtils.GetGenericConstFromResx(this._rsm, "TWO_WAY_TEST")
            };
            this._cmbTestType.Items.AddRange(testTypeArray);

            this._cmbTestSteps.DropDownStyle = ComboBoxStyle.DropDownList;
            this._cmbTestSteps.Items.Clear();
            // Nine entries, "2" to "10"; index i-2 holds i.
            string[] tmp = new string[9];
            for (int i = 2; i <= 10; i++)
            {
                tmp[i - 2] = i.ToString();
            }

            this._cmbTestSteps.Items.AddRange(tmp);
            // Index 2 selects "4" as the default. The change event fires here, but _isInizialized
            // is still false, so nothing is computed.
            this._cmbTestSteps.SelectedIndex = 2;

            // Four characters cap the stroke time at 9999.
            this._txtTestStrokeTime.MaxLength = 4;
            
        }

        /// <summary>
        /// Computes total seconds from test type, steps, stroke time, the manager's Factor and
        /// _settlingTime. It stores the total and the step count on the wizard manager and shows
        /// the time. Unparsable input clears the estimate and disables Next.
        /// </summary>
        protected void _CalculateEstimatedTime()
        {
            int finalTime = 0;
            double strokeTime = 0;
            double totalStrokeTime = 0.0f;
            double totalSetlingTime = 0.0f;

            if (this._isInizialized)
            {
                try
                {
                    this._btnGo.Enabled = true;
                    int testType = this._cmbTestType.SelectedIndex;
                    // Convert.ToInt32 throws on an empty string or a non-integer such as "12.5",
                    // which sends control to the catch block.
                    int testSteps = Convert.ToInt32(this._cmbTestSteps.Text);
                    int stroke = Convert.ToInt32(this._txtTestStrokeTime.Text);
                    strokeTime = stroke * this._wizardManager.Factor;
                    // Two-way (index 1) doubles the steps: 4 becomes 8.
                    testSteps *= (testType + 1);
                    // One settling interval more than steps: settling 10 with 8 steps gives 10 * 9
                    // = 90.
                    totalSetlingTime = this._settlingTime * (testSteps + 1);
                    // Stroke count is 2 for one-way and 3 for two-way. Stroke 30 with Factor 1.0,
                    // two-way, gives 90, so finalTime is 90 + 90 = 180.
                    totalStrokeTime = strokeTime * (2 + testType);
                    // Math.Round with 0 digits rounds midpoints to even.
                    finalTime = Convert.ToInt32(Math.Round(totalStrokeTime + totalSetlingTime, 0));
                    // Set Global time
                    _wizardManager.EstimatedTestTime = finalTime;
                    // Stores the expanded step count (steps times 1 or 2), not the combo value.
                    _wizardManager.NumOfSteps = testSteps;
                    // Estimate test time
                    _setEstimatedTime(finalTime);
                }
                catch (Exception ex)
                {
                    // On any failure, Next stays disabled until a later recalculation succeeds.
                    _txtEstimatedTestDuration.Text = "";
                    _btnGo.Enabled = false;
                    // Non-blank bad text shows the error and is cleared; clearing raises
                    // TextChanged, and that pass fails on the empty text and lands here silently.
                    if (!this._txtTestStrokeTime.Text.Trim().Equals(""))
                    {
                        MessageBox.Show("Error " + ex.Message, "Exception", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        this._txtTestStrokeTime.Text = "";
                    }
                }
            }
        }


        #endregion

        #region Protected properties

        /// <summary>
        /// Gives derived pages access to the wizard manager.
        /// </summary>
        protected FxVMAWizardManager IN2ClientPlugin
        {
            get
            {
                return _wizardManager;
            }
        }

        protected System.Windows.Forms.Button ButtonBack
        {
            get
            {
                return this._btnBack;
            }
        }

        protected System.Windows.Forms.Button ButtonCancel
        {
            get
            {
                return this._btnCancel;
            }
        }

        protected System.Windows.Forms.Button ButtonNext
        {
            get
            {
                return this._btnGo;
            }
        }

        #endregion

        /// <summary>
        /// Adds 20% (truncated) and formats the result. 180 becomes 216, shown as "3.36" plus the
        /// minutes text, where 3.36 means 3 minutes 36 seconds and not a decimal. Totals under a
        /// minute show seconds, and zero or negative seconds show "0".
        /// </summary>
        private void _setEstimatedTime(int seconds)
        {
            int s;
            long m;
            seconds += (int)(seconds * 0.2);//al test fatto ho incrementato del 20% oltre l'attesa
            m=Math.DivRem(seconds, 60, out s);
            // Seconds are padded to two digits, so 125 shows "2.05".
            if (m > 0)
                this._txtEstimatedTestDuration.Text = m.ToString() + '.' + s.ToString().PadLeft(2, '0') + ' ' + FxVMAUtils.GetFormConstFromResx(this._rsm,this,"_TXTESTIMATEDTESTDURATION_MINUTES");
            else
                this._txtEstimatedTestDuration.Text = (s <= 0 ? "0" : s.ToString()) + ' ' + FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_TXTESTIMATEDTESTDURATION_SECONDS");
            
        }


        #region Windows Forms Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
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
            this.btnMainCanc = new System.Windows.Forms.Button();
            this.btnMainNext = new System.Windows.Forms.Button();
            this.lblMainDescription = new System.Windows.Forms.Label();
            this.lblLogo = new System.Windows.Forms.Label();
            this.lblMainTitle = new System.Windows.Forms.Label();
            this._btnBack = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this._txtEstimatedTestDuration = new System.Windows.Forms.TextBox();
            this._txtTestStrokeTime = new System.Windows.Forms.TextBox();
            this._cmbTestSteps = new System.Windows.Forms.ComboBox();
            this._cmbTestType = new System.Windows.Forms.ComboBox();
            this._lbEstimateDuration = new System.Windows.Forms.Label();
            this._lbStroketime = new System.Windows.Forms.Label();
            this._lbTestSteps = new System.Windows.Forms.Label();
            this._lbTestType = new System.Windows.Forms.Label();
            this._btnGo = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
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
            this.lblMainDescription.Size = new System.Drawing.Size(490, 60);
            this.lblMainDescription.TabIndex = 3;
            this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Northwind Automation Srl 2003..2008\r\n  All rights re" +
                "served";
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
            this._btnBack.Location = new System.Drawing.Point(241, 331);
            this._btnBack.Name = "_btnBack";
            this._btnBack.Size = new System.Drawing.Size(75, 23);
            this._btnBack.TabIndex = 6;
            this._btnBack.Text = "< Back";
            this._btnBack.UseVisualStyleBackColor = true;
            this._btnBack.Click += new System.EventHandler(this._btnMainBack_Click);
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this._txtEstimatedTestDuration);
            this.panel1.Controls.Add(this._txtTestStrokeTime);
            this.panel1.Controls.Add(this._cmbTestSteps);
            this.panel1.Controls.Add(this._cmbTestType);
            this.panel1.Controls.Add(this._lbEstimateDuration);
            this.panel1.Controls.Add(this._lbStroketime);
            this.panel1.Controls.Add(this._lbTestSteps);
            this.panel1.Controls.Add(this._lbTestType);
            this.panel1.Location = new System.Drawing.Point(0, 62);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(490, 259);
            this.panel1.TabIndex = 7;
            // 
            // _txtEstimatedTestDuration
            // 
            this._txtEstimatedTestDuration.Location = new System.Drawing.Point(31, 194);
            this._txtEstimatedTestDuration.Name = "_txtEstimatedTestDuration";
            this._txtEstimatedTestDuration.ReadOnly = true;
            this._txtEstimatedTestDuration.Size = new System.Drawing.Size(184, 20);
            this._txtEstimatedTestDuration.TabIndex = 2;
            // 
            // _txtTestStrokeTime
            // 
            this._txtTestStrokeTime.Location = new System.Drawing.Point(31, 144);
            this._txtTestStrokeTime.Name = "_txtTestStrokeTime";
            this._txtTestStrokeTime.Size = new System.Drawing.Size(184, 20);
            this._txtTestStrokeTime.TabIndex = 2;
            this._txtTestStrokeTime.TextChanged += new System.EventHandler(this._txtTestStrokeTime_TextChanged);
            // 
            // _cmbTestSteps
            // 
            this._cmbTestSteps.FormattingEnabled = true;
            this._cmbTestSteps.Location = new System.Drawing.Point(31, 96);
            this._cmbTestSteps.Name = "_cmbTestSteps";
            this._cmbTestSteps.Size = new System.Drawing.Size(185, 21);
            this._cmbTestSteps.TabIndex = 1;
            this._cmbTestSteps.SelectedIndexChanged += new System.EventHandler(this._cmbTestSteps_SelectedIndexChanged);
            // 
            // _cmbTestType
            // 
            this._cmbTestType.FormattingEnabled = true;
            this._cmbTestType.Location = new System.Drawing.Point(31, 46);
            this._cmbTestType.Name = "_cmbTestType";
            this._cmbTestType.Size = new System.Drawing.Size(185, 21);
            this._cmbTestType.TabIndex = 1;
            this._cmbTestType.SelectedIndexChanged += new System.EventHandler(this._cmbTestType_SelectedIndexChanged);
            // 
            // _lbEstimateDuration
            // 
            this._lbEstimateDuration.AutoSize = true;
            this._lbEstimateDuration.Location = new System.Drawing.Point(28, 179);
            this._lbEstimateDuration.Name = "_lbEstimateDuration";
            this._lbEstimateDuration.Size = new System.Drawing.Size(117, 13);
            this._lbEstimateDuration.TabIndex = 0;
            this._lbEstimateDuration.Text = "Estimated test duration:";
            // 
            // _lbStroketime
            // 
            this._lbStroketime.AutoSize = true;
            this._lbStroketime.Location = new System.Drawing.Point(28, 129);
            this._lbStroketime.Name = "_lbStroketime";
            this._lbStroketime.Size = new System.Drawing.Size(140, 13);
            this._lbStroketime.TabIndex = 0;
            this._lbStroketime.Text = "Test Stroke Time (seconds):";
            // 
            // _lbTestSteps
            // 
            this._lbTestSteps.AutoSize = true;
            this._lbTestSteps.Location = new System.Drawing.Point(28, 81);
            this._lbTestSteps.Name = "_lbTestSteps";
            this._lbTestSteps.Size = new System.Drawing.Size(61, 13);
            this._lbTestSteps.TabIndex = 0;
            this._lbTestSteps.Text = "Test Steps:";
            // 
            // _lbTestType
            // 
            this._lbTestType.AutoSize = true;
            this._lbTestType.Location = new System.Drawing.Point(28, 31);
            this._lbTestType.Name = "_lbTestType";
            this._lbTestType.Size = new System.Drawing.Size(58, 13);
            this._lbTestType.TabIndex = 0;
            this._lbTestType.Text = "Test Type:";
            // 
            // _btnGo
            // 
            this._btnGo.Enabled = false;
            this._btnGo.Location = new System.Drawing.Point(322, 331);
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
            this._btnCancel.Location = new System.Drawing.Point(403, 331);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 6;
            this._btnCancel.Text = "Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // FxVMAsTestParamsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.ClientSize = new System.Drawing.Size(490, 366);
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
            this.Name = "FxVMAsTestParamsForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FXVMA Plugin";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.ComponentModel.IContainer components;
        #endregion


    }
}

namespace JALBERIO.FxCommProN2.FxVMAPlugin.UI
{
	/// <summary>
	/// Opening page of the wizard: a picture and title with Next and Cancel; it shares the
	/// navigation and result pattern of the parameter page.
	/// </summary>
	public class Mainform : System.Windows.Forms.Form
	{
		#region Private Fields
		private ResourceManager _rsm;
		private FxVMAWizardManager _wizardManager;
		protected PageResult _wizardPageResult;
		#endregion Private Fields

		#region Form controls
			protected System.Windows.Forms.Button btnMainCanc;
			protected System.Windows.Forms.Button btnMainNext;
			protected System.Windows.Forms.Label lblMainDescription;
			protected System.Windows.Forms.Label lblLogo;
			protected System.Windows.Forms.Label lblMainTitle;
			protected System.Windows.Forms.Button _btnBack;
            protected System.Windows.Forms.Panel panel1;
		protected System.Windows.Forms.Button _btnGo;
		protected System.Windows.Forms.Button _btnCancel;
		private System.Windows.Forms.PictureBox _pBox;
		private System.Windows.Forms.Label _lblDesc;
		#endregion Form controls

		#region Class Init

		public Mainform()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Back keeps the designer's disabled state here, so only Next and Cancel can close this
		/// page.
		/// </summary>
		public Mainform(FxVMAWizardManager p, ResourceManager rsm)
		{
			
			InitializeComponent();

			_rsm = rsm;
			_wizardManager = p;

			// Default result, so a close without a button press reports a cancel.
			_wizardPageResult = PageResult.eCancel;
			_btnGo.Enabled = true;
			_btnCancel.Enabled = true;

			// Initialize static form controls
			_initializeControls();

		}


		#endregion

		#region EventHandlers
		private void _btnGo_Click(object sender, System.EventArgs e)
		{
			OnNext();
		}

		private void _btnMainBack_Click(object sender, System.EventArgs e)
		{
			OnBack();
		}

		private void _btnCancel_Click(object sender, EventArgs e)
		{
			OnCancel();
		}
		#endregion

		#region Public methods
		
		/// <summary>
		/// The caller reads WizardPageResult after Close returns to decide which page to show next.
		/// </summary>
		public virtual void OnNext()
		{
			this.Close();
			_wizardPageResult = PageResult.eNext;
		}

		public virtual void OnBack()
		{
			this.Close();
			_wizardPageResult = PageResult.eBack;
		}
		public virtual void OnCancel()
		{
			this.Close();
			_wizardPageResult = PageResult.eCancel;
		}

		public PageResult WizardPageResult
		{
			get
			{
				return _wizardPageResult;
			}
		}


		#endregion
		
		#region Protected methods

		/// <summary>
		/// Initialize all static controls
		/// </summary>
		private void _initializeControls()
		{
			// All labels
            FxVMAUtils.SetFormTextFromResx(this._rsm, this);

			// All buttons
            this._btnBack.Text = FxVMAUtils.GetGenericConstFromResx(this._rsm, this._btnBack.Name);
            this._btnCancel.Text = FxVMAUtils.GetGenericConstFromResx(this._rsm, this._btnCancel.Name);
            this._btnGo.Text = FxVMAUtils.GetGenericConstFromResx(this._rsm, this._btnGo.Name);

		}
		#endregion

		#region Protected properties

		/// <summary>
		/// Gives derived pages access to the wizard manager.
		/// </summary>
		protected FxVMAWizardManager IN2ClientPlugin
		{
			get
			{
				return _wizardManager;
			}
		}

		protected System.Windows.Forms.Button ButtonBack
		{
			get
			{
				return this._btnBack;
			}
		}

		protected System.Windows.Forms.Button ButtonCancel
		{
			get
			{
				return this._btnCancel;
			}
		}

		protected System.Windows.Forms.Button ButtonNext
		{
			get
			{
				return this._btnGo;
			}
		}

		#endregion
		
		#region Windows Forms Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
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
            this._lblDesc = new System.Windows.Forms.Label();
            this._pBox = new System.Windows.Forms.PictureBox();
            this._btnGo = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._pBox)).BeginInit();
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
            this.lblMainDescription.Size = new System.Drawing.Size(490, 60);
            this.lblMainDescription.TabIndex = 3;
            this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Northwind Automation Srl 2003..2008\r\n  All rights re" +
                "served";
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
            this._btnBack.Location = new System.Drawing.Point(241, 331);
            this._btnBack.Name = "_btnBack";
            this._btnBack.Size = new System.Drawing.Size(75, 23);
            this._btnBack.TabIndex = 6;
            this._btnBack.Text = "< Back";
            this._btnBack.UseVisualStyleBackColor = true;
            this._btnBack.Click += new System.EventHandler(this._btnMainBack_Click);
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.White;
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this._lblDesc);
            this.panel1.Controls.Add(this._pBox);
            this.panel1.Location = new System.Drawing.Point(0, 62);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(490, 263);
            this.panel1.TabIndex = 7;
            // 
            // _lblDesc
            // 
            this._lblDesc.AutoSize = true;
            this._lblDesc.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._lblDesc.Location = new System.Drawing.Point(148, 0);
            this._lblDesc.Name = "_lblDesc";
            this._lblDesc.Size = new System.Drawing.Size(203, 17);
            this._lblDesc.TabIndex = 1;
            this._lblDesc.Text = "VAV Box Flow Test Wizard ";
            // 
            // _pBox
            // 
            this._pBox.Image = global::JALBERIO.FxCommProN2.FxVMAPlugin.Properties.Resources.FXVMA_color;
            this._pBox.Location = new System.Drawing.Point(116, 21);
            this._pBox.Name = "_pBox";
            this._pBox.Size = new System.Drawing.Size(259, 235);
            this._pBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this._pBox.TabIndex = 0;
            this._pBox.TabStop = false;
            // 
            // _btnGo
            // 
            this._btnGo.Enabled = false;
            this._btnGo.Location = new System.Drawing.Point(322, 331);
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
            this._btnCancel.Location = new System.Drawing.Point(403, 331);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 6;
            this._btnCancel.Text = "Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // Mainform
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.ClientSize = new System.Drawing.Size(490, 366);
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
            this.Name = "Mainform";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FXVMA Plugin";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._pBox)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		private System.ComponentModel.IContainer components;


		#endregion
	}

}
