namespace JALBERIO.FXCommProN2.UI
{
    partial class FrmChgPtPollRate
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblPollRate = new System.Windows.Forms.Label();
            this.nudPollRate = new JALBERIO.UI.Controls.NumericUpDown();
            this.btOk = new System.Windows.Forms.Button();
            this.btCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lblPollRate.Location = new System.Drawing.Point(12, 14);
            this.lblPollRate.Name = "lblPollRate";
            this.lblPollRate.Size = new System.Drawing.Size(150, 20);
            this.nudPollRate.Location = new System.Drawing.Point(170, 12);
            this.nudPollRate.Name = "nudPollRate";
            this.nudPollRate.Size = new System.Drawing.Size(80, 20);
            this.nudPollRate.Minimum = 1;
            this.nudPollRate.Maximum = 3600;
            this.nudPollRate.Value = 5;
            this.btOk.Location = new System.Drawing.Point(94, 46);
            this.btOk.Name = "btOk";
            this.btOk.Size = new System.Drawing.Size(75, 23);
            this.btOk.Click += new System.EventHandler(this.btOk_Click);
            this.btCancel.Location = new System.Drawing.Point(175, 46);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ClientSize = new System.Drawing.Size(262, 80);
            this.Controls.Add(this.lblPollRate);
            this.Controls.Add(this.nudPollRate);
            this.Controls.Add(this.btOk);
            this.Controls.Add(this.btCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.Name = "FrmChgPtPollRate";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.AcceptButton = this.btOk;
            this.CancelButton = this.btCancel;
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label lblPollRate;
        private JALBERIO.UI.Controls.NumericUpDown nudPollRate;
        private System.Windows.Forms.Button btOk;
        private System.Windows.Forms.Button btCancel;
    }
}
