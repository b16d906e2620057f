/*
 * Shows the wizard manager's devices in a grid, lets the user tick which ones to test, and records
 * whether the user chose Next, Back or Cancel in a PageResult. The constructor loads captions and
 * column headers from the resource manager, and the Load handler adds one ticked row per distinct
 * N2 address. The "select all" checkbox and clicks on the tick cells keep each other in step. On
 * Next, each row's tick is copied to the matching device's ToBeTested flag, and the form stays
 * open until at least one device is selected.
 */
using System;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.CommPro.UI;
using JALBERIO.FXCommProN2.FxVMAPlugin;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.UI
{
    public partial class NetworkForm : Form
    {
        #region Fields
        private System.Resources.ResourceManager _rsm;
        private FxVMAWizardManager _wizardManager;
        /// <summary>
        /// Set to eCancel in the constructor and changed only by OnNext, OnBack or OnCancel, so any
        /// other way of closing reports cancel.
        /// </summary>
        protected PageResult _wizardPageResult;
        #endregion

        #region Form Constructor
        public NetworkForm(FxVMAWizardManager p, System.Resources.ResourceManager rsm)
        {
            InitializeComponent();

            _rsm = rsm;
            _wizardManager = p;
            _wizardPageResult = PageResult.eCancel;
            // The designer creates these three buttons disabled; this page turns them on.
            _btnGo.Enabled = true;
            _btnCancel.Enabled = true;
            _btnBack.Enabled = true;

            // Rows are added when the form loads, after the captions and headers below have been
            // set.
            this.Load += new EventHandler(_Mainform_Load);

            _initializeControls();
        }
        #endregion
        #region Private Method

        private void _ckBoxSelect_CheckedChanged(object sender, EventArgs e)
        {
            if (_ckBoxSelect.Checked)
            {
                _ckBoxSelect.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "DESELECTALL");
            }
            else
            {
                _ckBoxSelect.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "SELECTALL");
            }

            // Writes the checkbox state into column 0 of every row, ticking or clearing all
            // devices at once.
            foreach (DataGridViewRow drn in _dataGridViewNetwork.Rows)
            {
                ((DataGridViewCheckBoxCell)drn.Cells[0]).Value = _ckBoxSelect.Checked;
            }
        }
        /// <summary>
        /// Treats the clicked cell's stored Value as the state before the click and negates it.
        /// Example with three rows: rows 1 and 2 are ticked and row 0 is clicked, so counter
        /// becomes 1 + 2 = 3, which equals the row count, and the box is set to Deselect All. Any
        /// count between 0 and the row count leaves the box unchanged.
        /// </summary>
        private void _dataGridViewNetwork_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            int counter = 0;
            if (e.ColumnIndex == 0 && e.RowIndex >= 0)
            {
                bool bVal = !Convert.ToBoolean(((DataGridViewCheckBoxCell)_dataGridViewNetwork.Rows[e.RowIndex].Cells[0]).Value.ToString());
                if (bVal)
                {
                    counter++;
                }
                foreach (DataGridViewRow drn in _dataGridViewNetwork.Rows)
                {
                    if (drn.Index != e.RowIndex)
                    {
                        if (Convert.ToBoolean(((DataGridViewCheckBoxCell)drn.Cells[0]).Value.ToString()))
                        {
                            counter++;
                        }
                    }
                }
                if (counter == _dataGridViewNetwork.Rows.Count)
                {
                    _ckBoxSelect.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "DESELECTALL");
                    // Setting Checked raises _ckBoxSelect_CheckedChanged when the state changes,
                    // and that handler rewrites every row's tick to match.
                    _ckBoxSelect.Checked = true;
                }
                else if (counter == 0)
                {
                    _ckBoxSelect.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "SELECTALL");
                    _ckBoxSelect.Checked = false;
                }
            }
        }

        private void _Mainform_Load(object sender, EventArgs e)
        {
            int rowIndex = 0;
            foreach (IFxVMADeviceData x in _wizardManager.IFxVMADeviceDatas())
            {
                FXCommProN2.Client.IFxDevice dev = x.IN2Device;
                bool displayDevice = false;
                foreach (DataGridViewRow drn in _dataGridViewNetwork.Rows)
                {
                    // Compares the stored address text with the device's N2Address. Rows with a
                    // null address are skipped, and a match means the device is already listed and
                    // is not added again.
                    DataGridViewTextBoxCell c = (DataGridViewTextBoxCell)drn.Cells[(int)eColumnHeader.DevAddr];
                    if (c.Value != null)
                    {
                        if (c.Value.ToString().Equals(dev.N2Address))
                        {
                            displayDevice = true;
                            break;
                        }
                    }
                }
                if (!displayDevice)
                {

                    // Rows.Add() returns the index of the new row. With AllowUserToAddRows turned
                    // off, the grid has no placeholder row to skip.
                    rowIndex = _dataGridViewNetwork.Rows.Add();

                    DataGridViewRow dr = _dataGridViewNetwork.Rows[rowIndex];

                    dr.Cells[(int)eColumnHeader.DevSelection].Value = true;
                    dr.Cells[(int)eColumnHeader.Device].Value = dev.Name;
                    dr.Cells[(int)eColumnHeader.DevAddr].Value = dev.N2Address;
                    dr.Cells[(int)eColumnHeader.DevAppType].Value = "1";
                    dr.Cells[(int)eColumnHeader.DevAppID].Value = dev.ApplicationID;
                }
            }
        }

        private void _btnGo_Click(object sender, EventArgs e)
        {
            // Stays true until a matched row is found ticked. If it is still true after the loop,
            // nothing was selected, so a message is shown and the page does not advance.
            bool bCanShowNextPage = true;

            foreach (DataGridViewRow drn in _dataGridViewNetwork.Rows)
            {
                foreach (IFxVMADeviceData x in _wizardManager.IFxVMADeviceDatas())
                {
                    // Only rows whose address matches a device are processed. Each matched device
                    // has its ToBeTested value overwritten from the grid, even after a ticked row
                    // has already been found.
                    if (x.IN2Device.N2Address.Equals(drn.Cells[(int)eColumnHeader.DevAddr].Value.ToString()))
                    {
                        x.ToBeTested = Convert.ToBoolean(drn.Cells[(int)eColumnHeader.DevSelection].Value);
                        if (bCanShowNextPage && x.ToBeTested)
                        {
                            bCanShowNextPage = false;
                        }
                        break;
                    }
                }
            }
            if (bCanShowNextPage)
            {
                MessageBox.Show(FxVMAUtils.GetGenericConstFromResx(_rsm, "SELECT_AT_LEAST_DEVICE"));
                return;
            }
            this.OnNext();
        }

        private void _btnMainBack_Click(object sender, EventArgs e)
        {
            this.OnBack();
        }

        private void _btnCancel_Click(object sender, EventArgs e)
        {
            this.OnCancel();
        }
        #endregion


        #region Public Method
        public virtual void OnNext()
        {
            // Close runs first and the result is set afterwards. WizardPageResult returns whatever
            // value was set last.
            Close();
            _wizardPageResult = PageResult.eNext;
        }
        public virtual void OnBack()
        {
            Close();
            _wizardPageResult = PageResult.eBack;
        }
        public virtual void OnCancel()
        {
            Close();
            _wizardPageResult = PageResult.eCancel;
        }
        #endregion
        #region Public Properties
        public PageResult WizardPageResult
        {
            get { return _wizardPageResult; }
        }
        #endregion
        #region Protected Properties

        /// <summary>
        /// Derived forms get the same wizard manager that was passed to the constructor.
        /// </summary>
        protected FxVMAWizardManager IN2ClientPlugin
        {
            get
            {
                return _wizardManager;
            }
        }


        /// <summary>
        /// Derived pages can reach the navigation buttons through these properties, for example to
        /// enable, disable or relabel them.
        /// </summary>
        protected Button ButtonBack
        {
            get
            {
                return _btnBack;
            }
        }

        protected Button ButtonCancel
        {
            get
            {
                return _btnCancel;
            }
        }

        protected Button ButtonNext
        {
            get
            {
                return _btnGo;
            }
        }
        #endregion
        #region Private Method

        private void _initializeControls()
        {
            // Button captions are looked up with each button's Name as the generic resource key.
            // Header keys are scoped to this form.
            FxVMAUtils.SetFormTextFromResx(_rsm, this);
            _btnBack.Text = FxVMAUtils.GetGenericConstFromResx(_rsm, _btnBack.Name);
            _btnCancel.Text = FxVMAUtils.GetGenericConstFromResx(_rsm, _btnCancel.Name);
            _btnGo.Text = FxVMAUtils.GetGenericConstFromResx(_rsm, _btnGo.Name);

            // The eColumnHeader values are used as column indexes, so their order must match the
            // order of Columns.AddRange in the designer.
            _dataGridViewNetwork.Columns[(int)eColumnHeader.DevSelection].HeaderText = FxVMAUtils.GetFormConstFromResx(_rsm, this, "_COLUMN_SELECTION");
            _dataGridViewNetwork.Columns[(int)eColumnHeader.Device].HeaderText = FxVMAUtils.GetFormConstFromResx(_rsm, this, "_COLUMN_DEVICE");
            _dataGridViewNetwork.Columns[(int)eColumnHeader.DevAddr].HeaderText = FxVMAUtils.GetFormConstFromResx(_rsm, this, "_COLUMN_DEVICE_ADDRESS");
            _dataGridViewNetwork.Columns[(int)eColumnHeader.DevAppType].HeaderText = FxVMAUtils.GetFormConstFromResx(_rsm, this, "_COLUMN_APP_TYPE");
            _dataGridViewNetwork.Columns[(int)eColumnHeader.DevAppID].HeaderText = FxVMAUtils.GetFormConstFromResx(_rsm, this, "_COLUMN_APP_ID");

            _dataGridViewNetwork.AllowUserToAddRows = false;
            // Fill mode stretches the visible columns to the grid's width. The widths set in the
            // designer only act as starting sizes.
            _dataGridViewNetwork.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;

            // Matches the designer's initial Checked state of true, where the box offers to clear
            // every tick.
            _ckBoxSelect.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "DESELECTALL");
        }

        #endregion
    }
}
