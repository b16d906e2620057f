namespace JALBERIO.FXCommProN2.UI.FirmwareRecovery
{
    partial class FrmFwRecovery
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
            this.lblDeviceType = new System.Windows.Forms.Label();
            this.cbDeviceType = new System.Windows.Forms.ComboBox();
            this.lblAddress = new System.Windows.Forms.Label();
            this.nudAddress = new JALBERIO.UI.Controls.NumericUpDown();
            this.lblFileFw = new System.Windows.Forms.Label();
            this.txtFileFw = new System.Windows.Forms.TextBox();
            this.btBrowse = new System.Windows.Forms.Button();
            this.btStart = new System.Windows.Forms.Button();
            this.btCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lblDeviceType.Location = new System.Drawing.Point(12, 14);
            this.lblDeviceType.Name = "lblDeviceType";
            this.lblDeviceType.Size = new System.Drawing.Size(110, 20);
            this.cbDeviceType.Location = new System.Drawing.Point(130, 12);
            this.cbDeviceType.Name = "cbDeviceType";
            this.cbDeviceType.Size = new System.Drawing.Size(200, 21);
            this.cbDeviceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbDeviceType.FormattingEnabled = true;
            this.cbDeviceType.SelectedIndexChanged += new System.EventHandler(this.cbDeviceType_SelectedIndexChanged);
            this.lblAddress.Location = new System.Drawing.Point(12, 42);
            this.lblAddress.Name = "lblAddress";
            this.lblAddress.Size = new System.Drawing.Size(110, 20);
            this.nudAddress.Location = new System.Drawing.Point(130, 40);
            this.nudAddress.Name = "nudAddress";
            this.nudAddress.Size = new System.Drawing.Size(60, 20);
            this.nudAddress.Minimum = 1;
            this.nudAddress.Maximum = 255;
            this.lblFileFw.Location = new System.Drawing.Point(12, 70);
            this.lblFileFw.Name = "lblFileFw";
            this.lblFileFw.Size = new System.Drawing.Size(110, 20);
            this.txtFileFw.Location = new System.Drawing.Point(130, 68);
            this.txtFileFw.Name = "txtFileFw";
            this.txtFileFw.Size = new System.Drawing.Size(200, 20);
            this.btBrowse.Location = new System.Drawing.Point(336, 67);
            this.btBrowse.Name = "btBrowse";
            this.btBrowse.Size = new System.Drawing.Size(30, 22);
            this.btBrowse.Text = "...";
            this.btBrowse.Click += new System.EventHandler(this.btBrowse_Click);
            this.btStart.Location = new System.Drawing.Point(210, 100);
            this.btStart.Name = "btStart";
            this.btStart.Size = new System.Drawing.Size(75, 23);
            this.btStart.Click += new System.EventHandler(this.btStart_Click);
            this.btCancel.Location = new System.Drawing.Point(291, 100);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ClientSize = new System.Drawing.Size(378, 134);
            this.Controls.Add(this.lblDeviceType);
            this.Controls.Add(this.cbDeviceType);
            this.Controls.Add(this.lblAddress);
            this.Controls.Add(this.nudAddress);
            this.Controls.Add(this.lblFileFw);
            this.Controls.Add(this.txtFileFw);
            this.Controls.Add(this.btBrowse);
            this.Controls.Add(this.btStart);
            this.Controls.Add(this.btCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.Name = "FrmFwRecovery";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.CancelButton = this.btCancel;
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label lblDeviceType;
        private System.Windows.Forms.ComboBox cbDeviceType;
        private System.Windows.Forms.Label lblAddress;
        private JALBERIO.UI.Controls.NumericUpDown nudAddress;
        private System.Windows.Forms.Label lblFileFw;
        private System.Windows.Forms.TextBox txtFileFw;
        private System.Windows.Forms.Button btBrowse;
        private System.Windows.Forms.Button btStart;
        private System.Windows.Forms.Button btCancel;
    }
}
