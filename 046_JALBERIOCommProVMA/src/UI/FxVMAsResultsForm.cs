/*
 * Shows the results of a box flow test as a wizard page, with one grid row per tested device. On
 * load, CreateColumnsGrid builds the grid's columns from the test parameters of the first device
 * that is to be tested and was online. PopulateResultGrid then fills the rows from the same device
 * list held by _wizardManager, and the save button hands that list to TxtExport. The Next, Back
 * and Cancel handlers close the form and record a PageResult, which the caller reads through
 * WizardPageResult.
 */
using System;
using System.Text;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using System.Runtime;

using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.CommPro.VMA.Export;

namespace JALBERIO.CommPro.VMA.UI
{
	/// <summary>
	/// Grid columns run device, address, an optional command column, one flow column per step from
	/// "_0" to "_n", then ratedFlow, status and errSum; the row code addresses cells by these
	/// positions and names.
	/// </summary>
	public class FxVMAsResultsForm : System.Windows.Forms.Form
	{
		#region control fields
		protected System.Windows.Forms.Button btnMainCanc;
		protected System.Windows.Forms.Button btnMainNext;
		protected System.Windows.Forms.Label lblMainDescription;
		protected System.Windows.Forms.Label lblLogo;
		protected System.Windows.Forms.Label lblMainTitle;
		protected System.Windows.Forms.Button _btnMainBack;
		protected System.Windows.Forms.Panel panel1;

		protected System.Windows.Forms.Button _btnGo;
		protected System.Windows.Forms.Button _btnCancel;
		private System.Windows.Forms.DataGridView _dgResult;
		private System.Windows.Forms.Label _lblTestSum; 
		private System.Windows.Forms.Button _btnSaveToFile;
		
		#endregion

		#region Local fields

		/// <summary>
		/// _Wizard manager
		/// </summary>
		private IFxVMAWizardManager _wizardManager; 

		/// <summary>
		/// The wizard page result_
		/// </summary>
		protected PageResult _wizardPageResult;

		#endregion
		
		/// <summary>
		/// Number of decimals for the flow values shown in the grid, e.g. a flow of 12.34567 is
		/// shown as "12.346".
		/// </summary>
		private int _decimalDigitValue = 3; 

		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Leaves _wizardManager unset; only the other constructor supplies the device list that
		/// the grid and the export read.
		/// </summary>
		public FxVMAsResultsForm()
		{
			InitializeComponent();
		}
		
		/// <summary>
		/// Takes the wizard manager whose device data the grid and the export read.
		/// </summary>
		public FxVMAsResultsForm(IFxVMAWizardManager p)
		{
			InitializeComponent();
			_wizardManager = p;
			// Cancel is the default, so a close that bypasses the three handlers reports eCancel.
			this._wizardPageResult = PageResult.eCancel;
			
			// The designer creates these buttons disabled, and _btnCancel also invisible; this
			// line enables Cancel but does not make it visible.
			this._btnGo.Enabled = true;
			this._btnCancel.Enabled = true;

			this._btnGo.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_RESULTS_FORM_BTN_GO.ToString());
			this._btnMainBack.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_RESULTS_FORM_BTN_MAIN_BACK.ToString());
			this._btnSaveToFile.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_RESULTS_FORM_BTN_SAVE_TO_FILE.ToString());
			this._lblTestSum.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_RESULTS_FORM_LBL_TEST_SUM.ToString());
		}

		/// <summary>
		/// Columns must exist first, because PopulateResultGrid writes to cells by the column names
		/// "_j" and "errSum" and by index.
		/// </summary>
		private void FxVMAsResultsForm_Load(object sender, EventArgs e)
		{
			CreateColumnsGrid();
			PopulateResultGrid();
		}

		private void _btnSaveToFile_Click(object sender, EventArgs e)
		{
			// Exports to the folder the user picks; if the dialog is cancelled, nothing is
			// written.
			FolderBrowserDialog fbd = new FolderBrowserDialog();
			fbd.Description = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_RESULTS_FORM_FLDBW_DESCRIPTION.ToString());
			if (fbd.ShowDialog() == DialogResult.OK)
			{
				try
				{
				// Any exception from building or running the export is shown to the user in a
				// message box instead of propagating.
				TxtExport _txtExport = new TxtExport(fbd.SelectedPath, this._wizardManager.IFxVMADeviceDatas()); 
				_txtExport.DoExport(); 
				}
				catch(Exception exc)
				{
					MessageBox.Show(exc.Message); 
				}
			}
			// Runs whether or not a folder was chosen.
			fbd.Dispose(); 
		}

		/// <summary>
		/// Each of the three navigation methods closes the form and then stores the matching
		/// PageResult; subclasses may override them.
		/// </summary>
		public virtual void OnNext()
		{
			this.Close();
			this._wizardPageResult = PageResult.eNext;
		}

		public virtual void OnBack()
		{
			this.Close();
			this._wizardPageResult = PageResult.eBack;
		}

		public virtual void OnCancel()
		{		
			this.Close();
			this._wizardPageResult = PageResult.eCancel;
		}

		/// <summary>
		/// Read by the wizard after the form closes to decide which page comes next.
		/// </summary>
		public PageResult WizardPageResult
		{
			get { return _wizardPageResult; }
		}

		/// <summary>
		/// The designer starts Back disabled; the wizard sets this to allow going back.
		/// </summary>
		public bool BackButtonEnabled
		{
			set { this._btnMainBack.Enabled = value; }
		}

		/// <summary>
		/// Adds one row per tested device with a new address. For two-way tests (_hysteresis
		/// false), an extra "decreasing" row holds the samples of the return sweep.
		/// </summary>
		private void PopulateResultGrid()
		{
			int _newRow = 0; 
			bool _hysteresis = false; 
			bool _starterIsOpen = false; 
			ReadOnlyCollection<TestSample> _testSamples;
			DataGridViewRow _newGridRow;
			int _testSteps = 0;
			bool _isRowAdded = false; 
			int j = 0;

			foreach (IFxVMADeviceData deviceData in this._wizardManager.IFxVMADeviceDatas())
			{
				if (deviceData.ToBeTested)
				{
					_isRowAdded = false;
					// Column 1 holds the address; the extra decreasing rows leave it null, so the
					// null check skips them.
					foreach(DataGridViewRow r in this._dgResult.Rows)
					{   
						// check if row with this address exists. if not add new 
						DataGridViewTextBoxCell currCell = (DataGridViewTextBoxCell)r.Cells[1];
						if ( currCell.Value != null && currCell.Value.ToString().Equals(deviceData.Address) )
						{
							_isRowAdded = true; 
							break; 
						}
					}

					if (!_isRowAdded)
					{
						_newRow = _dgResult.Rows.Add();
						_newGridRow = this._dgResult.Rows[_newRow];

						_newGridRow.Cells[0].Value = deviceData.Name;
						_newGridRow.Cells[1].Value = deviceData.Address;

						if (deviceData.NetStatusDuringTest == eFxVMANetworkStatus.Online)
						{

							// _hysteresis is only updated from this device a few lines below, so
							// here it still holds the previous device's value (false for the first
							// device).
							if (_hysteresis == false)
							{
								_newGridRow.Cells[2].Value = FxVMAUtils.GetConstFromResx( 
								  eFxVMALocalization.FXVMAS_RESULTS_FORM_RESULT_COMMAND_INCREASING.ToString());
							}
						
							_testSamples = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples;
							_testSteps = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps;									
							// Despite its name, _hysteresis is true for a one-way test.
							_hysteresis = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis == TestHysteresis.eOneWay; 
							_starterIsOpen = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.StartingMode == ActuatorStartingMode.Open;

							j = 0;
							// With n = 4, a one-way test starting open fills "_0".."_4" from
							// samples 4 down to 0, and a test starting closed fills them from
							// samples 0..4. A two-way test starting open goes to the else branch
							// and fills them from samples 4..8, so two-way samples hold 2n + 1
							// entries.
							if ( _hysteresis || (!_hysteresis && !_starterIsOpen))
							{
								//0 ... n
								for (int i = _starterIsOpen ? _testSteps : 0; i <= _testSteps && i >= 0; i += _starterIsOpen ? -1 : 1)
								{								
									_newGridRow.Cells["_" + j.ToString()].Value = Math.Round(_testSamples[i].Flow, _decimalDigitValue).ToString();
									j++;
								}						   						
							}
							else if ( !_hysteresis )
							{
								//n ... 2n - two ways - Starter is open
								for (int i = _testSteps; i <= _testSteps * 2 && i >= _testSteps; i++)
								{								
									_newGridRow.Cells["_" + j.ToString()].Value = Math.Round(_testSamples[i].Flow, _decimalDigitValue).ToString();
									j++;
								}							
							}
							// Flow columns start at index 2 for one-way tests and at 3 for two-way
							// tests, so ratedFlow is at 3 + n or 4 + n; status and errSum follow
							// it.
							_newGridRow.Cells[2 + _testSteps + 1 + (_hysteresis ? 0 : 1)].Value = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.RatedBoxFlow.ToString();
							_newGridRow.Cells[3 + _testSteps + 1 + (_hysteresis ? 0 : 1)].Value = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestStatus.ToString();
							((DataGridViewTextBoxCell)_newGridRow.Cells[4 + _testSteps + (_hysteresis ? 0 : 1)]).Style.WrapMode = DataGridViewTriState.True;
							// Turns the raw error byte into a comma-separated list of text labels.
							_newGridRow.Cells[4 + _testSteps + 1 + (_hysteresis ? 0 : 1)].Value = DescritTestErrorSummary(deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestErrorSummary.RawValue());
						}
						else
						{
							// An offline device gets only its name, its address and "Off Line" in
							// errSum, all shown in red, and gets no decreasing row.
							_newGridRow.Cells[0].Style.ForeColor = Color.Red;
							_newGridRow.Cells[1].Style.ForeColor = Color.Red;
							_newGridRow.Cells["errSum"].Style.ForeColor = Color.Red;
							_newGridRow.Cells["errSum"].Value = "Off Line";
						}			
				
						if ( !_hysteresis && deviceData.NetStatusDuringTest == eFxVMANetworkStatus.Online)
						{
							_testSamples = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples;
							// This row leaves name and address empty; it sits right under its
							// device's row.
							_newRow = _dgResult.Rows.Add();
							_newGridRow = this._dgResult.Rows[_newRow];

							_newGridRow.Cells[2].Value = FxVMAUtils.GetConstFromResx( 
								eFxVMALocalization.FXVMAS_RESULTS_FORM_RESULT_COMMAND_DECREASING.ToString());  
							
							// With n = 4, a test starting open fills "_0".."_4" from samples 4
							// down to 0, and a test starting closed fills them from samples 8 down
							// to 4.
							j = 0; 
							//starter is open - n...0 			[or]
							//starter is close - 2n...n
							for (int i = _starterIsOpen ? _testSteps : _testSteps * 2 ; 
								i <= _testSteps * 2 && i >= (_starterIsOpen? 0 : _testSteps) ; 
								i--)
							{								
								_newGridRow.Cells["_" + j.ToString()].Value = Math.Round(_testSamples[i].Flow, _decimalDigitValue).ToString();
								j++;
							}													
						}
					}
				}
			}
		}

		/// <summary>
		/// Takes the raw byte from TestErrorSummary.RawValue() and maps each set bit to a localized
		/// label.
		/// </summary>
		private string DescritTestErrorSummary(byte errSum)
		{
			StringBuilder _errors = new StringBuilder(); 
			
			int errCode = Convert.ToInt32(errSum);
			// Each mask has every bit but one set, so the OR reaches 255 only when that bit is set
			// in errCode. 254 tests bit 0, 253 bit 1, up to 127 for bit 7; e.g. 5 | 254 = 255 but
			// 5 | 253 = 253. Matching labels are joined with ", " in this order, and a code with
			// none of them set gives an empty string.
			if ((errCode | 254) == 255)
			{
				 _errors.AppendFormat("{0}", 
					 FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_LARGE_DP_OFFSET.ToString()));
			}
			if ((errCode | 253) == 255)
			{
				if (_errors.Length > 0)
					_errors.Append(", ");				
				_errors.AppendFormat("{0}", 
					FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_FLOW_NOT_RELIABLE.ToString()));				
			}

			if ((errCode | 251) == 255)
			{
				if (_errors.Length > 0)
					_errors.Append(", ");				
				_errors.AppendFormat("{0}", FxVMAUtils.GetConstFromResx
					(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_DAMPER_NOT_RESPONDING.ToString()));
			}

			if ((errCode | 247) == 255)
			{
				if (_errors.Length > 0)
					_errors.Append(", ");				
				_errors.AppendFormat("{0}", 
					FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_POOR_FLOW_RESPONSE.ToString()));
			}

			if ((errCode | 239) == 255)
			{
				if (_errors.Length > 0)
					_errors.Append(", ");				
				_errors.AppendFormat("{0}", 
					FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_INSUFFICIENT_FLOW.ToString()));
			}

			if ((errCode | 223) == 255)
			{
				if (_errors.Length > 0)
					_errors.Append(", ");				
				_errors.AppendFormat("{0}", 
					FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_EXCESSIVE_FLOW.ToString()));
			}
			if ((errCode | 191) == 255)
			{
				if (_errors.Length > 0)
					_errors.Append(", ");				
				_errors.AppendFormat("{0}", 
					FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_NOT_INCREASING_FLOW.ToString()));
			}
			if ((errCode | 127) == 255)
			{
				if (_errors.Length > 0)
					_errors.Append(", ");				
				_errors.AppendFormat("{0}", 
					FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_EXCESSIVE_HYSTERESIS.ToString()));
			}

			return _errors.ToString(); 
		}

		/// <summary>
		/// Rebuilds every column each time it is called. The step count and direction come only
		/// from the first device that is to be tested and was online, and PopulateResultGrid
		/// assumes the other devices match that layout.
		/// </summary>
		private void CreateColumnsGrid()
		{
			DataGridViewColumn _newGridColumn = new DataGridViewColumn(new DataGridViewTextBoxCell());
			bool _hysteresis = false; 
			int _testSteps = 0; 			
			decimal _step = 0; 
		    
			// Clearing first keeps repeated loads from adding duplicate columns.
			_dgResult.Columns.Clear(); 						
			
			// If no device qualifies, the step count stays 0 and _hysteresis stays false. The grid
			// then gets a command column and a single "100%" flow column.
			foreach (IFxVMADeviceData deviceData in this._wizardManager.IFxVMADeviceDatas())
			{
				if (deviceData.ToBeTested && deviceData.NetStatusDuringTest == eFxVMANetworkStatus.Online)
				{
					ReadOnlyCollection<TestSample> _testSamples = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples;
					_testSteps = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps;
					ActuatorStartingMode _starterIsOpen = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.StartingMode;
					_hysteresis = deviceData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis == TestHysteresis.eOneWay; 
				
					break; 
				}
			}

			_newGridColumn.HeaderText = FxVMAUtils.GetConstFromResx(
				eFxVMALocalization.FXVMAS_RESULTS_FORM_RESULT_COLUMNS_DEVICE.ToString());
			_newGridColumn.Name = "device";
			_newGridColumn.Width = 80;
			_dgResult.Columns.Add(_newGridColumn);
			
			_newGridColumn = new DataGridViewColumn(new DataGridViewTextBoxCell());
			_newGridColumn.HeaderText = FxVMAUtils.GetConstFromResx(
				eFxVMALocalization.FXVMAS_RESULTS_FORM_RESULT_COLUMNS_ADDRESS.ToString());
			_newGridColumn.Name = "address";
			_newGridColumn.Width = 60;
			_dgResult.Columns.Add(_newGridColumn);
			
			// Only two-way tests get a command column, which holds the increasing and decreasing
			// labels.
			if (!_hysteresis)
			{
				_newGridColumn = new DataGridViewColumn(new DataGridViewTextBoxCell());
				_newGridColumn.HeaderText = FxVMAUtils.GetConstFromResx(
					eFxVMALocalization.FXVMAS_RESULTS_FORM_RESULT_COLUMNS_COMMAND.ToString());
				_newGridColumn.Name = "address";
				_newGridColumn.Width = 80;
				_dgResult.Columns.Add(_newGridColumn);				
			}

			// Integer division happens before the cast, e.g. with 3 steps 100 / 3 = 33, giving
			// headers 0%, 33%, 66% and 100%.
			_step = _testSteps > 0 ? (decimal)(100 / (_testSteps)) : 0;  
			
			for (int i = 0; i <= _testSteps; i++)
			{
				_newGridColumn = new DataGridViewColumn(new DataGridViewTextBoxCell());				

				// The last column is always labelled "100%", so rounding never leaves it at 99% or
				// 96%.
				if (i == _testSteps)
					_newGridColumn.HeaderText = "100%";
				else
					_newGridColumn.HeaderText = ( (decimal)i * Math.Round(_step, 0) ).ToString() + "%";

				// PopulateResultGrid writes flow values through these "_i" names.
				_newGridColumn.Name = "_" + i.ToString();
				_newGridColumn.Width = 50;
				_dgResult.Columns.Add(_newGridColumn);	
			}

			// These three trailing columns must keep their order; the row code reaches them by
			// offset from the step count.
			_newGridColumn = new DataGridViewColumn(new DataGridViewTextBoxCell());
			_newGridColumn.HeaderText = FxVMAUtils.GetConstFromResx(
				eFxVMALocalization.FXVMAS_RESULTS_FORM_RESULT_COLUMNS_RATED_BOX_FLOW.ToString());
			_newGridColumn.Name = "ratedFlow";
			_newGridColumn.Width = 60;
			_dgResult.Columns.Add(_newGridColumn);

			_newGridColumn = new DataGridViewColumn(new DataGridViewTextBoxCell());
			_newGridColumn.HeaderText = FxVMAUtils.GetConstFromResx(
				eFxVMALocalization.FXVMAS_RESULTS_FORM_RESULT_COLUMNS_STATUS.ToString());
			_newGridColumn.Name = "status";
			_newGridColumn.Width = 110;
			_dgResult.Columns.Add(_newGridColumn);

			_newGridColumn = new DataGridViewColumn(new DataGridViewTextBoxCell());
			_newGridColumn.HeaderText = FxVMAUtils.GetConstFromResx(
				eFxVMALocalization.FXVMAS_RESULTS_FORM_RESULT_COLUMNS_ERR_SUM.ToString());
			_newGridColumn.Name = "errSum";
			_newGridColumn.Width = 150;
			_dgResult.Columns.Add(_newGridColumn);
		}
        
		/// <summary>
		/// Expose the navigation buttons to subclasses; ButtonNext returns _btnGo.
		/// </summary>
		protected System.Windows.Forms.Button ButtonBack
		{
			get { return _btnMainBack; }
		}

		protected System.Windows.Forms.Button ButtonCancel
		{
			get { return _btnCancel; }
		}

		protected System.Windows.Forms.Button ButtonNext
		{
			get { return _btnGo; }
		}
		#region Méthodes Windows Form Designer

		/// <summary>
		/// Each button handler forwards to its virtual navigation method, so an override also
		/// applies to clicks.
		/// </summary>
		private void _btnGo_Click(object sender, EventArgs e)
		{
			OnNext();
		}

		private void _btnMainBack_Click(object sender, EventArgs e)
		{
			OnBack();
		}

		private void _btnCancel_Click(object sender, EventArgs e)
		{
			OnCancel();
		}

		/// <summary>
		/// Nettoyage des ressources utilisées.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only managed components are released when disposing; the base form disposes its own
			// controls.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Région requise pour la prise en charge du concepteur - ne modifiez pas
		/// le contenu de cette région avec l'éditeur de code.
		/// </summary>
		private void InitializeComponent()
		{
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			this.btnMainCanc = new System.Windows.Forms.Button();
			this.btnMainNext = new System.Windows.Forms.Button();
			this.lblMainDescription = new System.Windows.Forms.Label();
			this.lblLogo = new System.Windows.Forms.Label();
			this.lblMainTitle = new System.Windows.Forms.Label();
			this._btnMainBack = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this._btnSaveToFile = new System.Windows.Forms.Button();
			this._lblTestSum = new System.Windows.Forms.Label();
			this._dgResult = new System.Windows.Forms.DataGridView();
			this._btnGo = new System.Windows.Forms.Button();
			this._btnCancel = new System.Windows.Forms.Button();
			this.panel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this._dgResult)).BeginInit();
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
			this.lblMainDescription.Size = new System.Drawing.Size(704, 60);
			this.lblMainDescription.TabIndex = 3;
			this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Example Automation Ltd 2003..2008\r\n  All rights re" +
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
			// _btnMainBack
			// 
			this._btnMainBack.Enabled = false;
			this._btnMainBack.Location = new System.Drawing.Point(545, 331);
			this._btnMainBack.Name = "_btnMainBack";
			this._btnMainBack.Size = new System.Drawing.Size(75, 23);
			this._btnMainBack.TabIndex = 6;
			this._btnMainBack.Text = "< Back";
			this._btnMainBack.UseVisualStyleBackColor = true;
			this._btnMainBack.Click += new System.EventHandler(this._btnMainBack_Click);
			// 
			// panel1
			// 
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panel1.Controls.Add(this._btnSaveToFile);
			this.panel1.Controls.Add(this._lblTestSum);
			this.panel1.Controls.Add(this._dgResult);
			this.panel1.Location = new System.Drawing.Point(0, 62);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(704, 259);
			this.panel1.TabIndex = 7;
			// 
			// _btnSaveToFile
			// 
			this._btnSaveToFile.Location = new System.Drawing.Point(563, 224);
			this._btnSaveToFile.Name = "_btnSaveToFile";
			this._btnSaveToFile.Size = new System.Drawing.Size(137, 23);
			this._btnSaveToFile.TabIndex = 11;
			this._btnSaveToFile.Text = "Save to file";
			this._btnSaveToFile.UseVisualStyleBackColor = true;
			this._btnSaveToFile.Click += new System.EventHandler(this._btnSaveToFile_Click);
			// 
			// _lblTestSum
			// 
			this._lblTestSum.AutoSize = true;
			this._lblTestSum.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this._lblTestSum.Location = new System.Drawing.Point(0, 6);
			this._lblTestSum.Name = "_lblTestSum";
			this._lblTestSum.Size = new System.Drawing.Size(84, 13);
			this._lblTestSum.TabIndex = 10;
			this._lblTestSum.Text = "Test summary";
			// 
			// _dgResult
			// 
			this._dgResult.AllowUserToAddRows = false;
			this._dgResult.AllowUserToDeleteRows = false;
			this._dgResult.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
			this._dgResult.BackgroundColor = System.Drawing.Color.White;
			dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter;
			dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
			dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this._dgResult.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
			this._dgResult.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this._dgResult.Location = new System.Drawing.Point(3, 26);
			this._dgResult.Name = "_dgResult";
			this._dgResult.RowHeadersVisible = false;
			this._dgResult.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this._dgResult.Size = new System.Drawing.Size(696, 189);
			this._dgResult.TabIndex = 0;
			// 
			// _btnGo
			// 
			this._btnGo.Enabled = false;
			this._btnGo.Location = new System.Drawing.Point(626, 331);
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
			this._btnCancel.Location = new System.Drawing.Point(345, 331);
			this._btnCancel.Name = "_btnCancel";
			this._btnCancel.Size = new System.Drawing.Size(75, 23);
			this._btnCancel.TabIndex = 6;
			this._btnCancel.Text = "Cancel";
			this._btnCancel.UseVisualStyleBackColor = true;
			this._btnCancel.Visible = false;
			this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
			// 
			// FxVMAsResultsForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
			this.ClientSize = new System.Drawing.Size(704, 366);
			this.ControlBox = false;
			this.Controls.Add(this.panel1);
			this.Controls.Add(this._btnCancel);
			this.Controls.Add(this._btnGo);
			this.Controls.Add(this._btnMainBack);
			this.Controls.Add(this.lblMainTitle);
			this.Controls.Add(this.lblLogo);
			this.Controls.Add(this.lblMainDescription);
			this.Controls.Add(this.btnMainNext);
			this.Controls.Add(this.btnMainCanc);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Name = "FxVMAsResultsForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "FXVMA Plugin";
			this.Load += new System.EventHandler(this.FxVMAsResultsForm_Load);
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this._dgResult)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
