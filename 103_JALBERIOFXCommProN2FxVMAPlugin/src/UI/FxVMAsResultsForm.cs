/*
 * Shows the results of a box flow test as one page of a wizard, using the device data list
 * supplied by the wizard manager passed to the constructor. On load, the column layout is built
 * from the first tested device that was online. The grid then gets one row per tested device and,
 * for two-way online results, a second row for the decreasing command; each row holds rounded flow
 * samples, rated flow, status and decoded error flags. The Next, Back and Cancel buttons close the
 * form and record a PageResult that the caller reads through WizardPageResult. The save button
 * hands the same device data to TxtExport with a folder the user picks.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Resources;
using JALBERIO.FXCommProN2.FxVMAPlugin;
using JALBERIO.FXCommProN2.FxVMAPlugin.Export ;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.UI
{
    /// <summary>
    /// Risultato del test
    /// </summary>
    public partial class FxVMAsResultsForm : Form
    {
        /// <summary>
        /// Source of the device list read by both grid-building methods and by the export; only the
        /// two-argument constructor sets it.
        /// </summary>
        private FxVMAWizardManager _wizardManager;
        /// <summary>
        /// Resource manager behind every localised caption, column header and error text on this
        /// form.
        /// </summary>
        private ResourceManager _rsm;

        protected PageResult _wizardPageResult;

       /// <summary>
       /// Builds the controls only; the wizard manager and resource manager stay null.
       /// </summary>
       public FxVMAsResultsForm()
        {
            InitializeComponent();
        }

       /// <summary>
       /// Back keeps its designer state (disabled) until BackButtonEnabled is set, and Cancel is
       /// enabled here but stays hidden because the designer sets Visible to false.
       /// </summary>
       public FxVMAsResultsForm(FxVMAWizardManager p, ResourceManager rsm)
        {
            InitializeComponent();

            _rsm = rsm;

            this._wizardManager = p;

            // Default outcome, so a form closed without one of the wizard buttons reports cancel.
            this._wizardPageResult = PageResult.eCancel;

            // enable button
            _btnGo.Enabled = true;
            _btnCancel.Enabled = true;

            _btnGo.Text = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_BTNGO");
            _btnMainBack.Text = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_BTNMAINBACK");
            _btnSaveToFile.Text = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_BTNSAVETOFILE");
            _lblTestSum.Text= FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_LBLTESTSUM");
        }

        #region Wizard Implementation

        /// <summary>
        /// Columns must exist first, because PopulateResultGrid writes cells by the names
        /// "_0".."_N" and "errSum" and by positions that assume this column layout.
        /// </summary>
        private void FxVMAsResultsForm_Load(object sender, EventArgs e)
        {
            CreateColumnsGrid();

            PopulateResultGrid();
        }

        private void _btnSaveToFile_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog fd = new FolderBrowserDialog();

            fd.Description = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "FLDBW_DESCRIPTION");

            // The export runs only when a folder is confirmed; any exception while building or
            // running it is shown in a message box and the form stays open.
            if (fd.ShowDialog() == DialogResult.OK)
            {
                try
                {
                    TxtExport exp = new TxtExport(fd.SelectedPath, this._wizardManager.IFxVMADeviceDatas(), this._rsm);
                    exp.DoExport();
                }
                catch (Exception ex)
                {
                    System.Windows.Forms.MessageBox.Show(ex.Message);
                }

            }

            // Reached whether the dialog was confirmed or dismissed.
            fd.Dispose();
        }

        // Pass to the next page
        public virtual void OnNext()
        {
            // Close does not end this method, so the result is still recorded; callers read it
            // through WizardPageResult.
            Close();
            this._wizardPageResult = PageResult.eNext;
        }

        // Pass to previous page
        public virtual void OnBack()
        {
            Close();
            this._wizardPageResult = PageResult.eBack;
        }

        // Cancel the wizard
        public virtual void OnCancel()
        {
            Close();
            this._wizardPageResult = PageResult.eCancel;
        }

        #endregion

        #region Wizard Public Members


        /// <summary>
        /// Wizard result
        /// </summary>
        public PageResult WizardPageResult
        {
            get { return this._wizardPageResult; }
        }

        /// <summary>
        /// Back button enabled
        /// </summary>
        public bool BackButtonEnabled
        {
            // Set-only; the designer leaves Back disabled, so a caller that wants a working Back
            // step must set this to true.
            set { this._btnMainBack.Enabled = value; }
        }

        #endregion

        #region Private functions

        /// <summary>
        /// Popolamento grid.
        /// </summary>
        private void PopulateResultGrid()
        {
            // bKO and bNoDec are declared outside the device loop, so their values carry over from
            // one device to the next.
            int newRowIndex = 0;
            bool bNoDec = false;
            bool bKO = false;

            foreach (IFxVMADeviceData  devData in this._wizardManager.IFxVMADeviceDatas())
            {
                if (devData.ToBeTested == true)
                {
                    JALBERIO.FXCommProN2.Client.IFxDevice  device = (JALBERIO.FXCommProN2.Client.IFxDevice)devData.IN2Device;

                    // check if device is already added
                    bool sw = false;
                    // Skips a device whose address is already in column 1. Decreasing-command rows
                    // leave that cell null, which the null test passes over.
                    foreach (DataGridViewRow dgRow in this._dgResult.Rows)
                    {
                        DataGridViewTextBoxCell n2addr =  (DataGridViewTextBoxCell)dgRow.Cells[1];

                        if (n2addr.Value != null && n2addr.Value.ToString().Equals(((JALBERIO.FXCommProN2.Client.IN2Device)device).N2Address))
                        {
                            sw = true;
                            break;
                        }
                    }


                    if (sw == false)
                    {

                        newRowIndex = _dgResult.Rows.Add();
                        DataGridViewRow dataGridRow = _dgResult.Rows[newRowIndex];

                        dataGridRow.Cells[0].Value = ((JALBERIO.FXCommProN2.Client.IN2Device)device).Name;
                        dataGridRow.Cells[1].Value = ((JALBERIO.FXCommProN2.Client.IN2Device)device).N2Address;

                        if (devData.NetStatusDuringTest == JALBERIO.FXCommProN2.Client.NetworkStatus.Online)
                        {

                            // At this point bKO still holds the one-way flag of the previous
                            // online device (false for the first), because it is reassigned just
                            // below.
                            if (bKO == false)
                                dataGridRow.Cells[2].Value = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_DGRESULT_COMMAND_INCREASING");

                            //************ comando dal basso all'alto
                            //determina i valori utilizzati
                            System.Collections.ObjectModel.ReadOnlyCollection<TestSample> tsamp_alto = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples;
                            // N is TestSteps. The loops read indices 0..N and N..2N of the same
                            // sample list, so a two-way result needs at least 2N+1 samples and a
                            // one-way result at least N+1.
                            int TestSamplesNumber = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps;
                            // True for one-way hysteresis: no second row, and no command-column
                            // offset in the positions below.
                            bKO = (devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis == TestHysteresis.eOneWay);
                            bNoDec = (devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.StartingMode == ActuatorStartingMode.Open);

                            //inserimento rows
                            int index = 0;
                            // Traced for N=4: one-way with closed start reads samples 0..4;
                            // one-way with open start reads 4,3,2,1,0; two-way with closed start
                            // reads 0..4; two-way with open start takes the else branch and reads
                            // 4..8. Each sequence fills columns _0.._4 in order.
                            if (bKO || (!bKO && !bNoDec))
                            {
                                for (int i = (bNoDec == true ? TestSamplesNumber : 0); (i <= TestSamplesNumber) && (i >= 0); i = (bNoDec == true ? i - 1 : i + 1))
                                {
                                    // Flow is rounded to _decimalDigitValue (3) places and stored
                                    // as text.
                                    dataGridRow.Cells["_" + index.ToString()].Value = Math.Round(tsamp_alto[i].Flow, this._decimalDigitValue).ToString();
                                    index++;
                                }
                            }
                            else if (!bKO)
                            {
                                // Two-way with open start: samples N..2N fill the step columns,
                                // e.g. N=4 reads 4 through 8.
                                for (int i = TestSamplesNumber; (i <= TestSamplesNumber * 2) && (i >= TestSamplesNumber); i++)
                                {
                                    dataGridRow.Cells["_" + index.ToString()].Value = Math.Round(tsamp_alto[i].Flow, this._decimalDigitValue).ToString();
                                    index++;
                                }
                            }

                            // adding remain colums
                            dataGridRow.Cells[2 + (TestSamplesNumber + 1) + (bKO == true ? 0 : 1)].Value = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.RatedBoxFlow.ToString();
                            // Like the rated-flow cell before it, this position follows the column
                            // layout. Two-way puts the step block at columns 3..N+3, so rated flow
                            // is at N+4, status at N+5 and the error summary at N+6 (8, 9 and 10
                            // for N=4). One-way drops the +1. These match the headers only when
                            // this device's step count and hysteresis equal those of the device
                            // CreateColumnsGrid used.
                            dataGridRow.Cells[3 + (TestSamplesNumber + 1) + (bKO == true ? 0 : 1)].Value = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestStatus.ToString();
                            var cell = (DataGridViewTextBoxCell)dataGridRow.Cells[4 + (TestSamplesNumber) + (bKO == true ? 0 : 1)];
                            cell.Style.WrapMode = DataGridViewTriState.True;
                            // The raw error byte becomes a comma-separated list of localised flag
                            // texts.
                            dataGridRow.Cells[4 + (TestSamplesNumber + 1) + (bKO == true ? 0 : 1)].Value = DescritTestErrorSummary (devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestErrorSummary.RawValue());
                        }
                        else
                        {
                            // Misuro sballate. Device off line
                            dataGridRow.Cells[0].Style.ForeColor = Color.Red;
                            dataGridRow.Cells[1].Style.ForeColor = Color.Red;
                            // errSum is looked up by name so it lands on the last column whatever
                            // the layout. An offline device gets no samples, and bKO keeps its
                            // previous value.
                            dataGridRow.Cells["errSum"].Style.ForeColor = Color.Red;
                            dataGridRow.Cells["errSum"].Value = "Off Line";
                        }

                        //************ comando dall'alto al basso
                        if (bKO == false && devData.NetStatusDuringTest == JALBERIO.FXCommProN2.Client.NetworkStatus.Online)
                        {
                            //determina i valori utilizzati
                            System.Collections.ObjectModel.ReadOnlyCollection<TestSample> tsamp_alto = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples;
                            int TestSamplesNumber = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps;


                            // The second row carries only the decreasing-command text and samples;
                            // name and address stay empty.
                            newRowIndex = _dgResult.Rows.Add();
                            dataGridRow = _dgResult.Rows[newRowIndex];

                            // inserimento grid
                            dataGridRow.Cells[2].Value = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_DGRESULT_COMMAND_DECREASING");

                            int index = 0;
                            // With an open start this reads N down to 0; otherwise it reads 2N
                            // down to N. For example, N=4 with a closed start gives samples
                            // 8,7,6,5,4 into _0.._4.
                            for (int i=(bNoDec == true ? TestSamplesNumber : TestSamplesNumber*2);
                                (i <= TestSamplesNumber*2) && (i>= (bNoDec == true ? 0 : TestSamplesNumber));
                                i--)
                            {
                                dataGridRow.Cells["_" + index.ToString()].Value = Math.Round(tsamp_alto[i].Flow, this._decimalDigitValue).ToString();
                                index++;

                            }
                        }

                    }
                }
            }

        }

        /// <summary>
        /// checks the error codes and generates a description of the error.
        /// </summary>
        private string DescritTestErrorSummary(byte errSum)
        {
            StringBuilder sb = new StringBuilder();

            int errSumI = Convert.ToInt32(errSum);


            // Each mask has every bit set but one, so the OR reaches 0xFF only when errSum has
            // that missing bit: bit 0 here, then bits 1 to 7 in turn. For errSum 5, 5|254 and
            // 5|251 give 255 while 5|253 gives 253, so the first and third texts are joined with
            // ", ". Zero yields an empty string.
            if ((errSumI | 254) == 0xFF)
            {
                sb.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(this._rsm, "EN2BOXFLOWTESTERRORSUMMARY.ELARGEDPOFFSET"));
            }

            if ((errSumI | 253) == 0xFF)
            {
                // A separator is added only when an earlier flag already produced text.
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(this._rsm, "EN2BOXFLOWTESTERRORSUMMARY.EFLOWNOTRELIABLE"));
            }

            if ((errSumI | 251) == 0xFF)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(this._rsm, "EN2BOXFLOWTESTERRORSUMMARY.EDAMPERNOTRESPONDING"));
            }

            if ((errSumI | 247) == 0xFF)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(this._rsm, "EN2BOXFLOWTESTERRORSUMMARY.EPOORFLOWRESPONSE"));
            }

            if ((errSumI | 239) == 0xFF)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(this._rsm, "EN2BOXFLOWTESTERRORSUMMARY.EINSUFFICITNFLOW"));
            }

            if ((errSumI | 223) == 0xFF)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(this._rsm, "EN2BOXFLOWTESTERRORSUMMARY.EEXCESSIVEFLOW"));
            }

            if ((errSumI | 191) == 0xFF)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(this._rsm, "EN2BOXFLOWTESTERRORSUMMARY.ENOTINCREASINGFLOW"));
            }

            if ((errSumI | 127) == 0xFF)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(this._rsm, "EN2BOXFLOWTESTERRORSUMMARY.EEXCESSIVEHYSTERESISI"));
            }

            return sb.ToString();
        }

        /// <summary>
        /// Crea la struttura delle colonne di dgResult
        /// </summary>
        private void CreateColumnsGrid()
        {

            DataGridViewColumn dgCol = new DataGridViewColumn(new DataGridViewTextBoxCell());
            bool bNoDec = false;
            int TestSamplesNumber = 0;
            Decimal TestSamplesStep = 0;
            bool sw = false;

            // get test step from first device with to be tested = true
            _dgResult.Columns.Clear();
            // The layout comes from the first device that is both to be tested and online. If
            // there is none, N stays 0 and sw stays false, giving a command column and a single
            // "100%" step column.
            foreach (IFxVMADeviceData devData in this._wizardManager.IFxVMADeviceDatas())
            {
                if (devData.ToBeTested == true &&
                    devData.NetStatusDuringTest == JALBERIO.FXCommProN2.Client.NetworkStatus.Online)
                {
                    System.Collections.ObjectModel.ReadOnlyCollection<TestSample> tsamp = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples;
                    TestSamplesNumber = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps;
                    bNoDec = (devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.StartingMode == ActuatorStartingMode.Open);
                    // sw is true for one-way hysteresis, which leaves out the command column.
                    sw = (devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis == TestHysteresis.eOneWay);
                    break;
                }
            }

            // Header Semplici
            dgCol.HeaderText = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_DGRESULT_COLUMNS_DEVICE");
            dgCol.Name = "device";
            dgCol.Width = 80;
            _dgResult.Columns.Add(dgCol);
            dgCol = new DataGridViewColumn(new DataGridViewTextBoxCell());


            dgCol.HeaderText = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_DGRESULT_COLUMNS_ADDRESS");
            dgCol.Name = "address";
            dgCol.Width = 60;
            _dgResult.Columns.Add(dgCol);
            // The command column exists only for two-way results, and PopulateResultGrid assumes
            // it at index 2 in that case.
            if (sw == false)
            {
                dgCol = new DataGridViewColumn(new DataGridViewTextBoxCell());
                dgCol.HeaderText = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_DGRESULT_COLUMNS_COMMAND");
                dgCol.Name = "address";
                dgCol.Width = 80;
                _dgResult.Columns.Add(dgCol);
            }



            // 100/N is integer division before conversion. N=4 gives 25, so headers read
            // 0%,25%,50%,75%. N=3 gives 33, so they read 0%,33%,66%. The last column is forced to
            // "100%" because multiples of the truncated step can fall short of it.
            TestSamplesStep = TestSamplesNumber > 0 ? (100) / (TestSamplesNumber) : 0;
            // Header di step
            int i = 0;
            for (i = 0; i <= TestSamplesNumber; i++)
            {
                dgCol = new DataGridViewColumn(new DataGridViewTextBoxCell());
                if (i == TestSamplesNumber)
                {
                    dgCol.HeaderText = "100%";
                }
                else
                {
                    dgCol.HeaderText = ((Decimal)i * Math.Round(TestSamplesStep, 0)).ToString() + "%";
                }

                // These names are the keys PopulateResultGrid uses to write sample values.
                dgCol.Name = "_" + i.ToString();
                dgCol.Width = 50;
                _dgResult.Columns.Add(dgCol);
            }

            // Header Semplici
            dgCol = new DataGridViewColumn(new DataGridViewTextBoxCell());
            dgCol.HeaderText = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_DGRESULT_COLUMNS_RATEDBOXFLOW");
            dgCol.Name = "ratedFlow";
            dgCol.Width = 60;
            _dgResult.Columns.Add(dgCol);

            dgCol = new DataGridViewColumn(new DataGridViewTextBoxCell());
            dgCol.HeaderText = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_DGRESULT_COLUMNS_STATUS");
            dgCol.Name = "status";
            dgCol.Width = 110;
            _dgResult.Columns.Add(dgCol);

            dgCol = new DataGridViewColumn(new DataGridViewTextBoxCell());
            dgCol.HeaderText = FxVMAUtils.GetFormConstFromResx(this._rsm, this, "_DGRESULT_COLUMNS_ERRSUM");
            // Looked up by this name when marking an offline device.
            dgCol.Name = "errSum";
            dgCol.Width = 150;
            _dgResult.Columns.Add(dgCol);
        }
        #endregion

        #region Protected members

        /// <summary>
        /// Wizard manager
        /// </summary>
        protected FxVMAWizardManager IN2ClientPlugin
        {
            // Protected accessors let derived forms reach the manager and the wizard buttons.
            get { return this._wizardManager; }
        }

        /// <summary>
        /// Back button
        /// </summary>
        protected Button ButtonBack
        {
            get { return this._btnMainBack; }
        }

        /// <summary>
        /// Cancel button
        /// </summary>
        protected Button ButtonCancel
        {
            get { return this._btnCancel; }
        }

        /// <summary>
        /// Next Button
        /// </summary>
        protected Button ButtonNext
        {
            get { return this._btnGo; }
        }


        /// <summary>
        /// Next button click
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">Event args</param>
        private void _btnGo_Click(object sender, EventArgs e)
        {
            // Each click handler forwards to a virtual method, so derived forms can change the
            // behaviour of Next, Back and Cancel.
            OnNext();
        }

        /// <summary>
        /// Back button click
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">Event args</param>
        private void _btnMainBack_Click(object sender, EventArgs e)
        {
            OnBack();

        }

        /// <summary>
        /// Cancel button
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">Event args</param>
        private void _btnCancel_Click(object sender, EventArgs e)
        {
            OnCancel();

        }

        #endregion

    }
}
