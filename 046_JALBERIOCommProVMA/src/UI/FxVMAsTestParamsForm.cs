/*
 * Runs a wizard page for box flow test settings. On load it seeds the controls from each device
 * marked ToBeTested. It recomputes the estimated duration whenever test type, step count or stroke
 * time changes, and on Next it writes the chosen values back to every such device. Mainform is a
 * simpler page with the same Next/Back/Cancel handling. Each page closes itself and records in
 * WizardPageResult which button closed it, so the caller reads that property once the form has
 * closed.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA.UI
{
	public partial class FxVMAsTestParamsForm : System.Windows.Forms.Form
	{
	    // fields
        JALBERIO.CommPro.VMA.Interfaces.IFxVMAWizardManager _wizardManager ;        
		/// <summary>
		/// Starts as eCancel in the parameterised constructor, so closing the form any other way
		/// reports a cancel.
		/// </summary>
		protected PageResult           _wizardPageResult        ;
        /// <summary>
        /// Stays false until Load has read the device data. This keeps _CalculateEstimatedTime from
        /// running on the SelectedIndex changes made while the controls are being filled, before
        /// _settlingTime is known.
        /// </summary>
        private bool _isInizialized;
        /// <summary>
        /// Settling time per step, taken from the last tested device seen in Load; it feeds the
        /// estimate in _CalculateEstimatedTime.
        /// </summary>
        private int _settlingTime;

		public FxVMAsTestParamsForm()
		{
			_isInizialized = false;      
			InitializeComponent();
			}
		
		public FxVMAsTestParamsForm( JALBERIO.CommPro.VMA.Interfaces.IFxVMAWizardManager p )
		{
            _isInizialized = false;      
            InitializeComponent();

            _wizardManager         = p         ;
			_wizardPageResult      = PageResult.eCancel;

			_btnGo.Enabled     = true;
			_btnCancel.Enabled = true;
			_btnBack.Enabled = true;
            
            // Load is wired here rather than in the designer, so the parameterless constructor
            // never reads device data.
            this.Load += new System.EventHandler(this._Mainform_Load);
            // Setting _cmbTestSteps.SelectedIndex inside this call already raises
            // SelectedIndexChanged, which the _isInizialized guard ignores.
            _initializeControls();
		}

        /// <summary>
        /// Takes the largest TestSteps and the largest stroke time over all tested devices. Test
        /// type and settling time come from whichever tested device comes last. Only the first box
        /// flow test object of each device is read.
        /// </summary>
        private  void _Mainform_Load(object sender, System.EventArgs e)
        {
            int numOfSteps = 0;
            int estimatedTest = 0;
            int maxEstimatedTest = 0;
            foreach (IFxVMADeviceData devData in _wizardManager.IFxVMADeviceDatas())
            {
                if (devData.ToBeTested)
                {
                    // Index 0 is one-way and 1 is two-way, matching the order of the items added
                    // in _initializeControls.
                    _cmbTestType.SelectedIndex = devData.IBoxFlowTestObjects[0].BoxFlowTestParams.TestHysteresis ==  TestHysteresis.eOneWay ? 0 : 1;
                    numOfSteps = (numOfSteps < devData.IBoxFlowTestObjects[0].BoxFlowTestParams.TestSteps)? devData.IBoxFlowTestObjects[0].BoxFlowTestParams.TestSteps : numOfSteps;
                    estimatedTest = Convert.ToInt32(devData.IBoxFlowTestObjects[0].BoxFlowTestParams.EffStrokeTime);
                    maxEstimatedTest = (maxEstimatedTest < estimatedTest) ? estimatedTest : maxEstimatedTest;
                    _settlingTime = devData.IBoxFlowTestObjects[0].BoxFlowTestParams.SettlingTime;
                }
            }

            // Items are strings "2" to "10", so selection is by the string form of the step count.
            _cmbTestSteps.SelectedItem = numOfSteps.ToString();
            _txtTestStrokeTime.Text = maxEstimatedTest.ToString();            
            // Enabling the guard before the call lets the first estimate run with every control
            // already filled.
            _isInizialized = true;
            _CalculateEstimatedTime();
        }

        private void _txtTestStrokeTime_TextChanged(object sender, EventArgs e)
        {
            _CalculateEstimatedTime();
        }

        private void _btnGo_Click(object sender, System.EventArgs e)
        {
            foreach (IFxVMADeviceData devData in _wizardManager.IFxVMADeviceDatas())
            {
                if (devData.ToBeTested)
                {
                    // Inputs are matched by item name; inputs with other names are left untouched.
                    foreach (IFxCustomNetworkItem item in devData.IBoxFlowTestObjects[0].Inputs)
                    {
                        switch (item.Item.Name)
                        {
                            case "TestStrokeTime" :
                                item.Item.Value = item.Item.Type.CreateValue((object)((float)Convert.ToSingle(_txtTestStrokeTime.Text)));
                                break;

                            case "StepsRequired" :
                                item.Item.Value = item.Item.Type.CreateValue((object)(Convert.ToInt32(_cmbTestSteps.SelectedItem)));
                                break;

                            case "TestHysteresis":
                                int val = (_cmbTestType.SelectedIndex == 0) ? 0 : 1;
                                item.Item.Value = item.Item.Type.CreateValue((object)val);
                                break; 
                       } 
                    }
                        
                    // The same values also go into BoxFlowTestParams, so the next Load reads them
                    // back.
                    devData.IBoxFlowTestObjects[0].BoxFlowTestParams.TestSteps = Convert.ToInt32(_cmbTestSteps.SelectedItem);  
                    devData.IBoxFlowTestObjects[0].BoxFlowTestParams.TestStrokeTime = (float)Convert.ToSingle(_txtTestStrokeTime.Text);	
                    devData.IBoxFlowTestObjects[0].BoxFlowTestParams.TestHysteresis = (_cmbTestType.SelectedIndex == 0) ? TestHysteresis.eOneWay : TestHysteresis.eBidirectionalTest;
                }
            }


            this.OnNext();
        }

		private void _btnMainBack_Click(object sender, System.EventArgs e)
		{
            this.OnBack();		
		}

        private void _btnCancel_Click(object sender, System.EventArgs e)
        {
            this.OnCancel();
        }

		private void _cmbTestType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			_CalculateEstimatedTime();
		}

		private void _cmbTestSteps_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			 _CalculateEstimatedTime();
		}

        #region Virtual Methods

        /// <summary>
        /// Close runs before the result is set; both happen inside the button handler, so the value
        /// is in place once the form is closed.
        /// </summary>
        public virtual void OnNext()
		{
			Close();
			this._wizardPageResult = PageResult.eNext;
		}

		public virtual void OnBack()
		{
            Close();
			this._wizardPageResult = PageResult.eBack;
		}

        public virtual void OnCancel()
        {
            Close();
            this._wizardPageResult = PageResult.eCancel;
        }
        #endregion

		/// <summary>
		/// Only meaningful after the form has closed via one of the three buttons; before that it
		/// holds the constructor's eCancel.
		/// </summary>
		public PageResult WizardPageResult
		{
			get { return _wizardPageResult; }
		}

        private void _initializeControls()
        {
            this.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TEST_PARAMS_FORM.ToString());

            _btnBack.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_BACK.ToString());
            _btnCancel.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_CANCEL.ToString());
            _btnGo.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_GO.ToString());

            _lbTestType.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TEST_PARAMS_FORM_LBL_TEST_TYPE.ToString());
            _lbTestSteps.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TEST_PARAMS_FORM_LBL_TEST_STEPS.ToString());
            _lbStroketime.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TEST_PARAMS_FORM_LBL_STROKE_TIME.ToString());
            _lbEstimateDuration.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TEST_PARAMS_FORM_LBL_ESTIMATE_DURATION.ToString());

            _cmbTestType.DropDownStyle = ComboBoxStyle.DropDownList;
            _cmbTestType.Items.Clear();
            string[] tmpArray = 
            {  
            FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_ONE_WAY_TEST.ToString()),
            FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_TWO_WAY_TEST.ToString())
            };            
            _cmbTestType.Items.AddRange(tmpArray);


            // DropDownList stops free text, so Convert.ToInt32 on the selected text only sees "2"
            // to "10".
            _cmbTestSteps.DropDownStyle = ComboBoxStyle.DropDownList;
            _cmbTestSteps.Items.Clear();
            string[] tmpArray1 = new string[9];
            // Fills slots 0 to 8 with "2" to "10"; for example i = 2 goes to slot 0.
            for (int i = 2; i <= 10; i++)
            {
                tmpArray1[i-2] = i.ToString();
            }
            _cmbTestSteps.Items.AddRange(tmpArray1);
            // Index 2 selects "4" as the default until Load applies the device value.
            _cmbTestSteps.SelectedIndex = 2;

            // Limits stroke time input to four characters.
            _txtTestStrokeTime.MaxLength = 4;
        }

		/// <summary>
		/// Turns the three inputs into seconds and stores them in the wizard manager along with the
		/// doubled step count. Any parse failure disables Next instead of propagating.
		/// </summary>
		protected void _CalculateEstimatedTime()
		{
			int time = 0;
			double baseTime = 0;
			double to = 0;
			double tot = 0;

			if (_isInizialized)
			{
				try
				{
					_btnGo.Enabled = true;
					int testHysteresisValue= _cmbTestType.SelectedIndex;
					int steps = Convert.ToInt32(_cmbTestSteps.Text);
					// Parsed as an integer, so text such as "1.5" throws and lands in the catch.
					int strokeTime = Convert.ToInt32(_txtTestStrokeTime.Text); 
			
					// Example with Factor 1, stroke 30, 4 steps, two-way and settling time 5:
					// steps becomes 8, tot = 5 × 9 = 45, to = 30 × 3 = 90, so time = 135.
					baseTime = (double)strokeTime * _wizardManager.Factor;
					steps = steps * (testHysteresisValue + 1); // se bidirezionale è il doppio di step 
                    tot = (double) _settlingTime*(steps + 1) ; 
					to = baseTime * (2 + testHysteresisValue);
					time = Convert.ToInt32( Math.Round(to + tot , 0)); 

					_wizardManager.EstimatedTestTime = time; 
					_wizardManager.NumOfSteps = steps;
					_setEstimatedTime(time); 
				}
				catch (Exception Ex)
				{
					_txtEstimatedTestDuration.Text = "";
					_btnGo.Enabled = false;
					// Blank text gets no message box. Clearing the box below fires TextChanged
					// again, and that second pass fails on the empty text silently.
					if (!_txtTestStrokeTime.Text.Trim().Equals(""))
					{
						MessageBox.Show("Error " + Ex.Message, "Exception", MessageBoxButtons.OK, MessageBoxIcon.Error);
						_txtTestStrokeTime.Text = "";
					}
				}
			}
		}

        protected Button ButtonBack
        {
            get { return _btnBack; }
        }

        protected Button ButtonCancel
        {
            get { return _btnCancel; }
        }

        protected Button ButtonNext
        {
            get { return _btnGo; }
        }

        /// <summary>
        /// Adds a 20% margin and formats as seconds under a minute, otherwise as minutes.seconds.
        /// </summary>
        private void _setEstimatedTime(int seconds)
        {
            int remainingSeconds = 0;
            // The margin is truncated to an int: 135 gains 27, giving 162.
            seconds += (int)(seconds * 0.2);
            long minutes = Math.DivRem(seconds, 60, out remainingSeconds);
            // 162 gives minutes 2 and remainingSeconds 42, so the else branch prints "2.42"
            // followed by the localized minutes label.
            if (minutes <= 0)
            {
                _txtEstimatedTestDuration.Text = (((remainingSeconds <= 0) ? "0" : remainingSeconds.ToString()) + " " + FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TEST_PARAMS_FORM_ESTIMATED_DURATION_SECONDS.ToString()));
                return;
            }
            else
            {
                // PadLeft keeps two second digits, so 61 seconds shows as "1.01".
                _txtEstimatedTestDuration.Text = minutes + "." + remainingSeconds.ToString().PadLeft(2, '0') + " " + FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TEST_PARAMS_FORM_ESTIMATED_DURATION_MINUTES.ToString());
            }
        }
    }

    public partial class Mainform : System.Windows.Forms.Form
    {
        // fields
        JALBERIO.CommPro.VMA.Interfaces.IFxVMAWizardManager _wizardManager;
        protected PageResult _wizardPageResult;


        public Mainform()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Only Go and Cancel are enabled; Back keeps the designer's disabled state, since this
        /// page has no previous page to return to.
        /// </summary>
        public Mainform( JALBERIO.CommPro.VMA.Interfaces.IFxVMAWizardManager p )
        {
            InitializeComponent();

            _wizardManager         = p         ;
			_wizardPageResult      = PageResult.eCancel;

			_btnGo.Enabled     = true;
			_btnCancel.Enabled = true;

            _initializeControls();
        }
	
		private void _btnGo_Click(object sender, System.EventArgs e)
		{
            this.OnNext();
		}

        private void _btnMainBack_Click(object sender, System.EventArgs e)
        {
            this.OnBack();
        }

        private void _btnCancel_Click(object sender, System.EventArgs e)
        {
            this.OnCancel();
        }

        #region Virtual Methods

        public virtual void OnNext()
		{
			Close();
			this._wizardPageResult = PageResult.eNext;
		}

		public virtual void OnBack()
		{
            Close();
			this._wizardPageResult = PageResult.eBack;
		}

        public virtual void OnCancel()
        {
            Close();
            this._wizardPageResult = PageResult.eCancel;
        }
        #endregion

		public PageResult WizardPageResult
		{
			get { return _wizardPageResult; }
		}

        protected System.Windows.Forms.Button ButtonBack
        {
            get { return _btnBack; }
        }

        protected System.Windows.Forms.Button ButtonCancel
        {
            get { return _btnCancel; }
        }

        protected System.Windows.Forms.Button ButtonNext
        {
            get { return _btnGo; }
        }

        private void _initializeControls()
        {
            this.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.MAIN_FORM.ToString());

            _btnBack.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_BACK.ToString());
            _btnCancel.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_CANCEL.ToString());
            _btnGo.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_GO.ToString());

        }
    }
}
