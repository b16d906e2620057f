/*
 * Dialog that lets the user pick an object polling rate from 1 to 360 seconds, opened at the
 * engine's current rate and read through ObjectPollRate after it closes with OK.
 */
using System;
using System.Resources;
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.Engine.Object;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    /// <summary>
    /// Asks the polling rate (seconds) for the selected watched objects, starting from the
    /// engine's object polling rate.
    /// </summary>
    public class FrmChgPollRate : Form
    {
        private Label _lblPollRate;
        private JALBERIO.UI.Controls.NumericUpDown _nudPollRate;
        private Button _btnOK;
        private Button _btnCancel;

        public FrmChgPollRate(ResourceManager resourcesManager, IObjectManager objectManager)
        {
            InitializeComponent();
            this.Text = Utilities.GetTextFromKey(resourcesManager, eLocalization.KEY_POLLING_RATE.ToString());
            _lblPollRate.Text = Utilities.GetTextFromKey(resourcesManager, eLocalization.KEY_OBJECT_POLLING_PARAMETERS.ToString());

            // The engine value is clamped to the spinner range set in InitializeComponent;
            // example: 0 shows as 1 and 500 as 360.
            decimal val = objectManager.Parameters.ObjectPollingRate;
            if (val < _nudPollRate.Minimum) val = _nudPollRate.Minimum;
            if (val > _nudPollRate.Maximum) val = _nudPollRate.Maximum;
            _nudPollRate.Value = val;
        }

        public double ObjectPollRate
        {
            get { return (double)_nudPollRate.Value; }
        }

        /// <summary>
        /// Enter and Esc close the dialog with OK and Cancel through AcceptButton and CancelButton.
        /// </summary>
        private void InitializeComponent()
        {
            this._lblPollRate = new System.Windows.Forms.Label();
            this._nudPollRate = new JALBERIO.UI.Controls.NumericUpDown();
            this._btnOK = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this._nudPollRate)).BeginInit();
            this.SuspendLayout();
            // 
            // _lblPollRate
            // 
            this._lblPollRate.AutoSize = true;
            this._lblPollRate.Location = new System.Drawing.Point(12, 16);
            this._lblPollRate.Name = "_lblPollRate";
            // 
            // _nudPollRate
            // 
            this._nudPollRate.Location = new System.Drawing.Point(180, 14);
            this._nudPollRate.Maximum = new decimal(new int[] { 360, 0, 0, 0 });
            this._nudPollRate.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this._nudPollRate.Name = "_nudPollRate";
            this._nudPollRate.Size = new System.Drawing.Size(60, 20);
            this._nudPollRate.TabIndex = 0;
            this._nudPollRate.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // 
            // _btnOK
            // 
            this._btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._btnOK.Location = new System.Drawing.Point(84, 50);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new System.Drawing.Size(75, 23);
            this._btnOK.TabIndex = 1;
            this._btnOK.Text = "OK";
            // 
            // _btnCancel
            // 
            this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(165, 50);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 2;
            this._btnCancel.Text = "Cancel";
            // 
            // FrmChgPollRate
            // 
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(254, 85);
            this.Controls.Add(this._lblPollRate);
            this.Controls.Add(this._nudPollRate);
            this.Controls.Add(this._btnOK);
            this.Controls.Add(this._btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmChgPollRate";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            ((System.ComponentModel.ISupportInitialize)(this._nudPollRate)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
