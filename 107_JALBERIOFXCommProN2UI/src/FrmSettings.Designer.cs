namespace JALBERIO.FXCommProN2.UI
{
    partial class FrmSettings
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
            this.lblScanFrom = new System.Windows.Forms.Label();
            this.nudScanFrom = new JALBERIO.UI.Controls.NumericUpDown();
            this.lblScanTo = new System.Windows.Forms.Label();
            this.nudScanTo = new JALBERIO.UI.Controls.NumericUpDown();
            this.lblTimeout = new System.Windows.Forms.Label();
            this.cbTimeout = new System.Windows.Forms.ComboBox();
            this.lblRetries = new System.Windows.Forms.Label();
            this.nudRetries = new JALBERIO.UI.Controls.NumericUpDown();
            this.lblDevicePollRate = new System.Windows.Forms.Label();
            this.nudDevicePollRate = new JALBERIO.UI.Controls.NumericUpDown();
            this.lblPointPollRate = new System.Windows.Forms.Label();
            this.nudPointPollRate = new JALBERIO.UI.Controls.NumericUpDown();
            this.lblUnitOfMeasure = new System.Windows.Forms.Label();
            this.cbUnitOfMeasure = new System.Windows.Forms.ComboBox();
            this.btDefault = new System.Windows.Forms.Button();
            this.btOk = new System.Windows.Forms.Button();
            this.btCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lblScanFrom.Location = new System.Drawing.Point(12, 14);
            this.lblScanFrom.Name = "lblScanFrom";
            this.lblScanFrom.Size = new System.Drawing.Size(150, 20);
            this.nudScanFrom.Location = new System.Drawing.Point(170, 12);
            this.nudScanFrom.Name = "nudScanFrom";
            this.nudScanFrom.Size = new System.Drawing.Size(80, 20);
            this.nudScanFrom.Minimum = 1;
            this.nudScanFrom.Maximum = 255;
            this.lblScanTo.Location = new System.Drawing.Point(12, 40);
            this.lblScanTo.Name = "lblScanTo";
            this.lblScanTo.Size = new System.Drawing.Size(150, 20);
            this.nudScanTo.Location = new System.Drawing.Point(170, 38);
            this.nudScanTo.Name = "nudScanTo";
            this.nudScanTo.Size = new System.Drawing.Size(80, 20);
            this.nudScanTo.Minimum = 1;
            this.nudScanTo.Maximum = 255;
            this.lblTimeout.Location = new System.Drawing.Point(12, 66);
            this.lblTimeout.Name = "lblTimeout";
            this.lblTimeout.Size = new System.Drawing.Size(150, 20);
            this.cbTimeout.Location = new System.Drawing.Point(170, 64);
            this.cbTimeout.Name = "cbTimeout";
            this.cbTimeout.Size = new System.Drawing.Size(120, 21);
            this.cbTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.lblRetries.Location = new System.Drawing.Point(12, 92);
            this.lblRetries.Name = "lblRetries";
            this.lblRetries.Size = new System.Drawing.Size(150, 20);
            this.nudRetries.Location = new System.Drawing.Point(170, 90);
            this.nudRetries.Name = "nudRetries";
            this.nudRetries.Size = new System.Drawing.Size(80, 20);
            this.nudRetries.Maximum = 10;
            this.lblDevicePollRate.Location = new System.Drawing.Point(12, 118);
            this.lblDevicePollRate.Name = "lblDevicePollRate";
            this.lblDevicePollRate.Size = new System.Drawing.Size(150, 20);
            this.nudDevicePollRate.Location = new System.Drawing.Point(170, 116);
            this.nudDevicePollRate.Name = "nudDevicePollRate";
            this.nudDevicePollRate.Size = new System.Drawing.Size(80, 20);
            this.nudDevicePollRate.Minimum = 100;
            this.nudDevicePollRate.Maximum = 3600000;
            this.nudDevicePollRate.Increment = 1000;
            this.lblPointPollRate.Location = new System.Drawing.Point(12, 144);
            this.lblPointPollRate.Name = "lblPointPollRate";
            this.lblPointPollRate.Size = new System.Drawing.Size(150, 20);
            this.nudPointPollRate.Location = new System.Drawing.Point(170, 142);
            this.nudPointPollRate.Name = "nudPointPollRate";
            this.nudPointPollRate.Size = new System.Drawing.Size(80, 20);
            this.nudPointPollRate.Minimum = 100;
            this.nudPointPollRate.Maximum = 3600000;
            this.nudPointPollRate.Increment = 1000;
            this.lblUnitOfMeasure.Location = new System.Drawing.Point(12, 170);
            this.lblUnitOfMeasure.Name = "lblUnitOfMeasure";
            this.lblUnitOfMeasure.Size = new System.Drawing.Size(150, 20);
            this.cbUnitOfMeasure.Location = new System.Drawing.Point(170, 168);
            this.cbUnitOfMeasure.Name = "cbUnitOfMeasure";
            this.cbUnitOfMeasure.Size = new System.Drawing.Size(120, 21);
            this.cbUnitOfMeasure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.btDefault.Location = new System.Drawing.Point(12, 204);
            this.btDefault.Name = "btDefault";
            this.btDefault.Size = new System.Drawing.Size(90, 23);
            this.btDefault.Click += new System.EventHandler(this.btDefault_Click);
            this.btOk.Location = new System.Drawing.Point(134, 204);
            this.btOk.Name = "btOk";
            this.btOk.Size = new System.Drawing.Size(75, 23);
            this.btOk.Click += new System.EventHandler(this.btOk_Click);
            this.btCancel.Location = new System.Drawing.Point(215, 204);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ClientSize = new System.Drawing.Size(302, 238);
            this.Controls.Add(this.lblScanFrom);
            this.Controls.Add(this.nudScanFrom);
            this.Controls.Add(this.lblScanTo);
            this.Controls.Add(this.nudScanTo);
            this.Controls.Add(this.lblTimeout);
            this.Controls.Add(this.cbTimeout);
            this.Controls.Add(this.lblRetries);
            this.Controls.Add(this.nudRetries);
            this.Controls.Add(this.lblDevicePollRate);
            this.Controls.Add(this.nudDevicePollRate);
            this.Controls.Add(this.lblPointPollRate);
            this.Controls.Add(this.nudPointPollRate);
            this.Controls.Add(this.lblUnitOfMeasure);
            this.Controls.Add(this.cbUnitOfMeasure);
            this.Controls.Add(this.btDefault);
            this.Controls.Add(this.btOk);
            this.Controls.Add(this.btCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.Name = "FrmSettings";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.CancelButton = this.btCancel;
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label lblScanFrom;
        private JALBERIO.UI.Controls.NumericUpDown nudScanFrom;
        private System.Windows.Forms.Label lblScanTo;
        private JALBERIO.UI.Controls.NumericUpDown nudScanTo;
        private System.Windows.Forms.Label lblTimeout;
        private System.Windows.Forms.ComboBox cbTimeout;
        private System.Windows.Forms.Label lblRetries;
        private JALBERIO.UI.Controls.NumericUpDown nudRetries;
        private System.Windows.Forms.Label lblDevicePollRate;
        private JALBERIO.UI.Controls.NumericUpDown nudDevicePollRate;
        private System.Windows.Forms.Label lblPointPollRate;
        private JALBERIO.UI.Controls.NumericUpDown nudPointPollRate;
        private System.Windows.Forms.Label lblUnitOfMeasure;
        private System.Windows.Forms.ComboBox cbUnitOfMeasure;
        private System.Windows.Forms.Button btDefault;
        private System.Windows.Forms.Button btOk;
        private System.Windows.Forms.Button btCancel;
    }
}
