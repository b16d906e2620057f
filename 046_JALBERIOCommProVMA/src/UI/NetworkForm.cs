/*
 * A wizard page that lists the wizard manager's devices in a grid, one row per distinct address,
 * each with a selection checkbox. The user can change rows one by one or all at once through the
 * select-all checkbox, and the click handler and that checkbox keep each other in step. On Next,
 * each row's choice is copied into the matching device's ToBeTested flag. Back, Next and Cancel
 * close the form and record a PageResult, which the caller reads through WizardPageResult once the
 * form has closed.
 */
using System;
using System.Windows.Forms;
using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA.UI
{
    public partial class NetworkForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Set only by the manager constructor, which also enables the buttons and hooks Load. With
        /// the parameterless constructor the buttons keep the disabled state the designer gives
        /// them.
        /// </summary>
        IFxVMAWizardManager _wizardManager;

        /// <summary>
        /// Starts as eCancel in the manager constructor, so the result reads Cancel unless Next or
        /// Back runs.
        /// </summary>
        protected PageResult _wizardPageResult;

       
        public NetworkForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Chains to this() so the designer controls exist before they are enabled and relabelled.
        /// </summary>
        public NetworkForm(IFxVMAWizardManager p):this()
        {
            _wizardManager = p;
            _wizardPageResult = PageResult.eCancel;
 

            // The designer creates these three buttons disabled.
            _btnGo.Enabled = true;
            _btnCancel.Enabled = true;
            _btnBack.Enabled = true;

            //Define event handler for form load (and populate datagrid)
            Load += new EventHandler(_Mainform_Load);
             
            // Replaces the designer's fixed texts with localized strings from the resources.
            _initializeControls();
            
        }


        /// <summary>
        /// Runs on a user click and also when the cell handler sets Checked in code, but only when
        /// Checked actually changes. Either way it forces every row to the new state, so any mixed
        /// selection is lost.
        /// </summary>
        private void _ckBoxSelect_CheckedChanged(Object sender, EventArgs e)
        {
            DataGridViewCell current_cell;
            
            // change checkbox caption
            if (_ckBoxSelect.Checked == true)
            {
                _ckBoxSelect.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM_DESELECT_ALL.ToString());
            }
            else
            {
                _ckBoxSelect.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM_SELECT_ALL.ToString());
            }
            // visit all the rows in the datagridview
            foreach (DataGridViewRow current_row in _dataGridViewNetwork.Rows)
            {

                // The cast relies on column index 0 being the checkbox column, matching the order
                // the designer adds the columns.
                current_cell = current_row.Cells[(int)eColumnHeader.DevSelection];

                DataGridViewCheckBoxCell cbox_cell = (DataGridViewCheckBoxCell)current_cell;

                cbox_cell.Value = _ckBoxSelect.Checked;
            }

        }


        private void _dataGridViewNetwork_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
    
            int n_selected = 0;

            // A RowIndex of -1 is a header click and is ignored.
            if (e.ColumnIndex == (int)eColumnHeader.DevSelection && e.RowIndex >= 0)
            {
               
                // Reads the stored Value of the clicked cell and negates it, taking the result as
                // the state the click is about to set. Value is never null here because Load fills
                // every row with true.
                bool changed = !System.Convert.ToBoolean(
                        _dataGridViewNetwork.Rows[e.RowIndex].Cells[(int)eColumnHeader.DevSelection].Value.ToString());

                if (changed == true)
                {
                    n_selected++;
                }

                // Counts the other rows that are checked; the clicked row was already counted
                // through its predicted state.
                foreach(DataGridViewRow current_row in _dataGridViewNetwork.Rows)
                {
                    if (current_row.Index != e.RowIndex)
                    {
                        if (System.Convert.ToBoolean(current_row.Cells[(int)eColumnHeader.DevSelection].Value.ToString()) == true)
                        {
                            n_selected++;
                        }
                    }                    
                }

                // Example with 3 rows: the clicked row stored false and the other two are true, so
                // n_selected is 3 and the box becomes checked. With a mixed count the box and its
                // caption are left as they were.
                if (n_selected == this._dataGridViewNetwork.Rows.Count)
                {
                    // change the check "Deselect All" in the proper state
                    this._ckBoxSelect.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM_DESELECT_ALL.ToString());
                    // Setting Checked raises CheckedChanged, which rewrites every row to this same
                    // value and sets the caption again.
                    this._ckBoxSelect.Checked = true;
                }
                else if (n_selected == 0)
                {
                    //change the check "Deselect All" in the proper state
                    this._ckBoxSelect.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM_SELECT_ALL.ToString());
                    this._ckBoxSelect.Checked = false;
                }

            }
        }

        /// <summary>
        /// Adds a row only for a device whose Address is not already in the grid. If several
        /// devices share an address, the first one keeps the row and the rest are skipped. The
        /// string comparison is case-sensitive.
        /// </summary>
        private void _Mainform_Load(object sender, EventArgs e)
        {
            int nrow = 0;
            bool exit;

            // Populate datagrid
            foreach (IFxVMADeviceData device in _wizardManager.IFxVMADeviceDatas())
            {

                exit = false;

                foreach (DataGridViewRow current_row in _dataGridViewNetwork.Rows)
                {
                    DataGridViewTextBoxCell current_cell = (DataGridViewTextBoxCell)current_row.Cells[(int)eColumnHeader.DevAddr];
                    if (current_cell.Value != null)
                    {
                        if ((current_cell.Value.ToString()).Equals(device.Address))
                        {
                            exit = true;
                            break;
                        }
                    }
                }

                if (exit == false)
                {
                    nrow = _dataGridViewNetwork.Rows.Add();
                    DataGridViewRow r = _dataGridViewNetwork.Rows[nrow] as DataGridViewRow;

                    // Every new row starts selected, which matches the designer's checked
                    // select-all box and its "Deselect All" caption.
                    r.Cells[(int)eColumnHeader.DevSelection].Value = true;
                    r.Cells[(int)eColumnHeader.Device].Value = device.Name;
                    r.Cells[(int)eColumnHeader.DevAddr].Value = device.Address;
                    // The application type is fixed at "1" and sits in a column the designer
                    // hides.
                    r.Cells[(int)eColumnHeader.DevAppType].Value = "1";
                    r.Cells[(int)eColumnHeader.DevAppID].Value = device.ApplicationId;
                }
            }

        }

        /// <summary>
        /// For each row, finds the first device with the same address and copies the row's checkbox
        /// into ToBeTested. Devices without a row are left untouched. If nothing is checked, or the
        /// grid is empty, a message is shown and the form stays open.
        /// </summary>
        private void _btnGo_Click(object sender, EventArgs e)
        {

            bool no_selection = true;

            foreach (DataGridViewRow current_row in _dataGridViewNetwork.Rows)
            {

                foreach (IFxVMADeviceData device in _wizardManager.IFxVMADeviceDatas())
                {
                    if (device.Address.Equals(current_row.Cells[(int)eColumnHeader.DevAddr].Value.ToString()))
                    {
                        device.ToBeTested = System.Convert.ToBoolean(current_row.Cells[(int)eColumnHeader.DevSelection].Value);
                        if ((no_selection == true) && (device.ToBeTested == true))
                        {
                            no_selection = false;
                        }
                        // Stops at the first device with a matching address, the same first-wins
                        // rule Load uses, so later devices with that address are not updated.
                        break;
                    }
                }
            }

            if ( no_selection == true)
            {
                System.Windows.Forms.MessageBox.Show(FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_SELECT_AT_LEAST_DEVICE.ToString()));
            }
            else
            {
                OnNext();
            }
                   
        }

        private void _btnMainBack_Click(object sender, EventArgs e)
        {
            OnBack();
        }

        private void _btnCancel_Click(object sender, EventArgs e)
        {
            OnCancel();
        }

        private void _initializeControls()
        {
            this.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM.ToString());
            _btnBack.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_BACK.ToString());
            _btnCancel.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_CANCEL.ToString());
            _btnGo.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_GO.ToString());

            _dataGridViewNetwork.Columns[(int)eColumnHeader.DevSelection].HeaderText = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM_COLUMN_SELECTION.ToString());
            _dataGridViewNetwork.Columns[(int)eColumnHeader.Device].HeaderText = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM_COLUMN_DEVICE.ToString());
            _dataGridViewNetwork.Columns[(int)eColumnHeader.DevAddr].HeaderText = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM_COLUMN_DEVICE_ADDRESS.ToString());
            _dataGridViewNetwork.Columns[(int)eColumnHeader.DevAppType].HeaderText = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM_COLUMN_APP_TYPE.ToString());
            _dataGridViewNetwork.Columns[(int)eColumnHeader.DevAppID].HeaderText = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM_COLUMN_APP_ID.ToString());
            // Keeps out the blank new-row. Its null cell values would break the ToString calls in
            // the click and Go handlers and skew the all-selected count.
            _dataGridViewNetwork.AllowUserToAddRows = false;
            _dataGridViewNetwork.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;

            // Matches the initial state, in which the box is checked and every row starts
            // selected.
            _ckBoxSelect.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.NETWORK_FORM_DESELECT_ALL.ToString());

        
        }
        /* ******************************************************************
         * EVENT SINKING
         * ****************************************************************** */

        /// <summary>
        /// Raised when the user presses the "Next" button
        /// </summary>
        public virtual void OnNext()
        {
            // The result is assigned after Close, so callers should read WizardPageResult only
            // once the form has closed.
            this.Close();
            _wizardPageResult = PageResult.eNext;
        }

        /// <summary>
        /// Raised when the user presses the "Back" button
        /// </summary>
        public virtual void OnBack()
        {
            this.Close();
            _wizardPageResult = PageResult.eBack;
        }

        /// <summary>
        /// Raised when the user presses the "Cancel" button.
        /// </summary>
        public virtual void OnCancel()
        {
            this.Close();
            _wizardPageResult = PageResult.eCancel;
        }

        /* ******************************************************************
         * PROPERTIES
         * ******************************************************************/

        /// <summary>
        /// The page result of the wizard.
        /// </summary>                
        public PageResult WizardPageResult
        {
            get
            {

                return _wizardPageResult;
            }
        }

        /// <summary>
        /// Gets a reference to the "Back" button.
        /// </summary>
        protected System.Windows.Forms.Button ButtonBack
        {
            get
            {
                return _btnBack;
            }
        }

        /// <summary>
        /// Gets a reference to the "Cancel" button.
        /// </summary>
        protected System.Windows.Forms.Button ButtonCancel
        {
            get
            {
                return _btnCancel;
            }
        }

        /// <summary>
        /// Gets a reference to the "Next" button.
        /// 
        /// </summary>
        /// 
        protected System.Windows.Forms.Button ButtonNext
        {
            get
            {
                return _btnGo;
            }
        }


    }
}
