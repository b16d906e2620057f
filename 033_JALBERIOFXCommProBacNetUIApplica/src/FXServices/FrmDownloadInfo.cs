/*
 * A read-only, four-column grid that the caller fills with one row per AddCompatibilityInfo call.
 * The caller can then use InfoCount to see whether any row was added before it shows the dialog.
 */
using System.Windows.Forms;

using JALBERIO.CommPro.Compatibility;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Services;

namespace JALBERIO.FXCommProBacNet.UI.Application.FXServices
{
    /// <summary>
    /// Lists the controllers whose application file failed the compatibility check, with the
    /// reason.
    /// </summary>
    public class FrmDownloadInfo : Form
    {
        private IServicesManager _serviceManager;
        private DataGridView _dgvInfo;
        private Button _btnOK;

        public FrmDownloadInfo(IServicesManager serviceManager)
        {
            InitializeComponent();
            _serviceManager = serviceManager;
        }

        public int InfoCount
        {
            // Users cannot add rows, so no blank new-row is counted; the count equals the number
            // of AddCompatibilityInfo calls.
            get { return _dgvInfo.Rows.Count; }
        }

        public void AddCompatibilityInfo(IController controller, string fileNamePath, AppCompatibleState state)
        {
            // The values follow the column order Device, Address, Application, Compatibility; only
            // the file name is shown, and the state is shown as its enum name.
            _dgvInfo.Rows.Add(controller.Name, controller.MacAddress.ToString(), System.IO.Path.GetFileName(fileNamePath), state.ToString());
        }

        private void InitializeComponent()
        {
            this._dgvInfo = new System.Windows.Forms.DataGridView();
            this._btnOK = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this._dgvInfo)).BeginInit();
            this.SuspendLayout();
            // 
            // _dgvInfo
            // 
            this._dgvInfo.AllowUserToAddRows = false;
            this._dgvInfo.AllowUserToDeleteRows = false;
            this._dgvInfo.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this._dgvInfo.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this._dgvInfo.ColumnCount = 4;
            this._dgvInfo.Columns[0].HeaderText = "Device";
            this._dgvInfo.Columns[1].HeaderText = "Address";
            this._dgvInfo.Columns[2].HeaderText = "Application";
            this._dgvInfo.Columns[3].HeaderText = "Compatibility";
            this._dgvInfo.Location = new System.Drawing.Point(12, 12);
            this._dgvInfo.Name = "_dgvInfo";
            this._dgvInfo.ReadOnly = true;
            this._dgvInfo.RowHeadersVisible = false;
            this._dgvInfo.Size = new System.Drawing.Size(500, 200);
            this._dgvInfo.TabIndex = 0;
            // 
            // _btnOK
            // 
            this._btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this._btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._btnOK.Location = new System.Drawing.Point(437, 222);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new System.Drawing.Size(75, 23);
            this._btnOK.TabIndex = 1;
            this._btnOK.Text = "OK";
            // 
            // FrmDownloadInfo
            // 
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnOK;
            this.ClientSize = new System.Drawing.Size(524, 257);
            this.Controls.Add(this._dgvInfo);
            this.Controls.Add(this._btnOK);
            this.Name = "FrmDownloadInfo";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Application Compatibility";
            ((System.ComponentModel.ISupportInitialize)(this._dgvInfo)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
