namespace ApdConverterInterop
{
    partial class FrmApdConverter
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.lblFile = new System.Windows.Forms.Label();
            this.grpProtocol = new System.Windows.Forms.GroupBox();
            this.rbNoProtocol = new System.Windows.Forms.RadioButton();
            this.rbN2 = new System.Windows.Forms.RadioButton();
            this.rbLON = new System.Windows.Forms.RadioButton();
            this.lblDevice = new System.Windows.Forms.Label();
            this.txtDevice = new System.Windows.Forms.TextBox();
            this.chkBackup = new System.Windows.Forms.CheckBox();
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.lblStatus = new System.Windows.Forms.Label();
            this.btnConvert = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.grpProtocol.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblFile
            // 
            this.lblFile.AutoEllipsis = true;
            this.lblFile.Location = new System.Drawing.Point(12, 9);
            this.lblFile.Name = "lblFile";
            this.lblFile.Size = new System.Drawing.Size(360, 20);
            this.lblFile.TabIndex = 0;
            // 
            // grpProtocol
            // 
            this.grpProtocol.Controls.Add(this.rbNoProtocol);
            this.grpProtocol.Controls.Add(this.rbN2);
            this.grpProtocol.Controls.Add(this.rbLON);
            this.grpProtocol.Location = new System.Drawing.Point(12, 32);
            this.grpProtocol.Name = "grpProtocol";
            this.grpProtocol.Size = new System.Drawing.Size(360, 48);
            this.grpProtocol.TabIndex = 1;
            this.grpProtocol.TabStop = false;
            this.grpProtocol.Text = "Protocol of the profile";
            // 
            // rbNoProtocol
            // 
            this.rbNoProtocol.Checked = true;
            this.rbNoProtocol.Location = new System.Drawing.Point(12, 18);
            this.rbNoProtocol.Name = "rbNoProtocol";
            this.rbNoProtocol.Size = new System.Drawing.Size(100, 22);
            this.rbNoProtocol.TabIndex = 0;
            this.rbNoProtocol.TabStop = true;
            this.rbNoProtocol.Text = "None";
            // 
            // rbN2
            // 
            this.rbN2.Location = new System.Drawing.Point(124, 18);
            this.rbN2.Name = "rbN2";
            this.rbN2.Size = new System.Drawing.Size(100, 22);
            this.rbN2.TabIndex = 1;
            this.rbN2.Text = "N2";
            // 
            // rbLON
            // 
            this.rbLON.Location = new System.Drawing.Point(236, 18);
            this.rbLON.Name = "rbLON";
            this.rbLON.Size = new System.Drawing.Size(100, 22);
            this.rbLON.TabIndex = 2;
            this.rbLON.Text = "LON";
            // 
            // lblDevice
            // 
            this.lblDevice.Location = new System.Drawing.Point(12, 92);
            this.lblDevice.Name = "lblDevice";
            this.lblDevice.Size = new System.Drawing.Size(60, 20);
            this.lblDevice.TabIndex = 2;
            this.lblDevice.Text = "Device";
            // 
            // txtDevice
            // 
            this.txtDevice.Location = new System.Drawing.Point(78, 89);
            this.txtDevice.Name = "txtDevice";
            this.txtDevice.Size = new System.Drawing.Size(140, 20);
            this.txtDevice.TabIndex = 3;
            // 
            // chkBackup
            // 
            this.chkBackup.Checked = true;
            this.chkBackup.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkBackup.Location = new System.Drawing.Point(236, 89);
            this.chkBackup.Name = "chkBackup";
            this.chkBackup.Size = new System.Drawing.Size(136, 22);
            this.chkBackup.TabIndex = 4;
            this.chkBackup.Text = "Backup the old file";
            // 
            // progressBar
            // 
            this.progressBar.Location = new System.Drawing.Point(12, 122);
            this.progressBar.Name = "progressBar";
            this.progressBar.Size = new System.Drawing.Size(360, 18);
            this.progressBar.TabIndex = 5;
            // 
            // lblStatus
            // 
            this.lblStatus.AutoEllipsis = true;
            this.lblStatus.Location = new System.Drawing.Point(12, 145);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(360, 20);
            this.lblStatus.TabIndex = 6;
            // 
            // btnConvert
            // 
            this.btnConvert.Location = new System.Drawing.Point(216, 172);
            this.btnConvert.Name = "btnConvert";
            this.btnConvert.Size = new System.Drawing.Size(75, 23);
            this.btnConvert.TabIndex = 7;
            this.btnConvert.Text = "Convert";
            this.btnConvert.Click += new System.EventHandler(this.btnConvert_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(297, 172);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 8;
            this.btnCancel.Text = "Cancel";
            // 
            // FrmApdConverter
            // 
            this.AcceptButton = this.btnConvert;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(384, 207);
            this.Controls.Add(this.lblFile);
            this.Controls.Add(this.grpProtocol);
            this.Controls.Add(this.lblDevice);
            this.Controls.Add(this.txtDevice);
            this.Controls.Add(this.chkBackup);
            this.Controls.Add(this.progressBar);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.btnConvert);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmApdConverter";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Apd Converter";
            this.grpProtocol.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Label lblFile;
        private System.Windows.Forms.GroupBox grpProtocol;
        private System.Windows.Forms.RadioButton rbNoProtocol;
        private System.Windows.Forms.RadioButton rbN2;
        private System.Windows.Forms.RadioButton rbLON;
        private System.Windows.Forms.Label lblDevice;
        private System.Windows.Forms.TextBox txtDevice;
        private System.Windows.Forms.CheckBox chkBackup;
        private System.Windows.Forms.ProgressBar progressBar;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Button btnConvert;
        private System.Windows.Forms.Button btnCancel;
    }
}
