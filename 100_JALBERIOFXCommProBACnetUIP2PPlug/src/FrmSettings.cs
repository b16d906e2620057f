/*
 * A fixed dialog that shows a loop time in a spin box and returns the edited number through
 * LoopTime; OK and Cancel close it with the matching dialog result.
 */
using System.Windows.Forms;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Edits the loop time of the peer-to-peer table.
    /// </summary>
    internal class FrmSettings : Form
    {
        private Label _lblLoopTime;
        private NumericUpDown _nudLoopTime;
        private Button _btnOK;
        private Button _btnCancel;

        public FrmSettings(int loopTime)
        {
            InitializeComponent();
            // Setting Value outside the spin box's range would throw, so out-of-range values are
            // clamped here, after InitializeComponent sets Maximum to 65535. For example, 70000
            // becomes 65535 and -5 becomes the default minimum of 0.
            if (loopTime < _nudLoopTime.Minimum)
                loopTime = (int)_nudLoopTime.Minimum;
            if (loopTime > _nudLoopTime.Maximum)
                loopTime = (int)_nudLoopTime.Maximum;
            _nudLoopTime.Value = loopTime;
        }

        public int LoopTime
        {
            get { return (int)_nudLoopTime.Value; }
        }

        private void InitializeComponent()
        {
            this._lblLoopTime = new System.Windows.Forms.Label();
            this._nudLoopTime = new System.Windows.Forms.NumericUpDown();
            this._btnOK = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this._nudLoopTime)).BeginInit();
            this.SuspendLayout();
            // 
            // _lblLoopTime
            // 
            this._lblLoopTime.AutoSize = true;
            this._lblLoopTime.Location = new System.Drawing.Point(12, 16);
            this._lblLoopTime.Name = "_lblLoopTime";
            this._lblLoopTime.Text = "P2P table loop time:";
            // 
            // _nudLoopTime
            // 
            this._nudLoopTime.Location = new System.Drawing.Point(150, 14);
            this._nudLoopTime.Maximum = new decimal(new int[] { 65535, 0, 0, 0 });
            this._nudLoopTime.Name = "_nudLoopTime";
            this._nudLoopTime.Size = new System.Drawing.Size(80, 20);
            this._nudLoopTime.TabIndex = 0;
            // 
            // _btnOK
            // 
            this._btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._btnOK.Location = new System.Drawing.Point(74, 50);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new System.Drawing.Size(75, 23);
            this._btnOK.TabIndex = 1;
            this._btnOK.Text = "OK";
            // 
            // _btnCancel
            // 
            this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(155, 50);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 2;
            this._btnCancel.Text = "Cancel";
            // 
            // FrmSettings
            // 
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(244, 85);
            this.Controls.Add(this._lblLoopTime);
            this.Controls.Add(this._nudLoopTime);
            this.Controls.Add(this._btnOK);
            this.Controls.Add(this._btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmSettings";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Settings";
            ((System.ComponentModel.ISupportInitialize)(this._nudLoopTime)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
