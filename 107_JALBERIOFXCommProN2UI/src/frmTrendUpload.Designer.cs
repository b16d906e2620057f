namespace JALBERIO.FXCommProN2.UI
{
    partial class frmTrendUpload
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
            this.clbDevices = new System.Windows.Forms.CheckedListBox();
            this.lblFolder = new System.Windows.Forms.Label();
            this.txtFolder = new System.Windows.Forms.TextBox();
            this.btBrowse = new System.Windows.Forms.Button();
            this.chkClearBuffer = new System.Windows.Forms.CheckBox();
            this.btOk = new System.Windows.Forms.Button();
            this.btCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.clbDevices.Location = new System.Drawing.Point(12, 12);
            this.clbDevices.Name = "clbDevices";
            this.clbDevices.Size = new System.Drawing.Size(330, 100);
            this.clbDevices.CheckOnClick = true;
            this.lblFolder.Location = new System.Drawing.Point(12, 122);
            this.lblFolder.Name = "lblFolder";
            this.lblFolder.Size = new System.Drawing.Size(80, 20);
            this.txtFolder.Location = new System.Drawing.Point(95, 120);
            this.txtFolder.Name = "txtFolder";
            this.txtFolder.Size = new System.Drawing.Size(211, 20);
            this.btBrowse.Location = new System.Drawing.Point(312, 119);
            this.btBrowse.Name = "btBrowse";
            this.btBrowse.Size = new System.Drawing.Size(30, 22);
            this.btBrowse.Text = "...";
            this.btBrowse.Click += new System.EventHandler(this.btBrowse_Click);
            this.chkClearBuffer.Location = new System.Drawing.Point(12, 148);
            this.chkClearBuffer.Name = "chkClearBuffer";
            this.chkClearBuffer.Size = new System.Drawing.Size(330, 20);
            this.btOk.Location = new System.Drawing.Point(186, 176);
            this.btOk.Name = "btOk";
            this.btOk.Size = new System.Drawing.Size(75, 23);
            this.btOk.Click += new System.EventHandler(this.btOk_Click);
            this.btCancel.Location = new System.Drawing.Point(267, 176);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ClientSize = new System.Drawing.Size(354, 210);
            this.Controls.Add(this.clbDevices);
            this.Controls.Add(this.lblFolder);
            this.Controls.Add(this.txtFolder);
            this.Controls.Add(this.btBrowse);
            this.Controls.Add(this.chkClearBuffer);
            this.Controls.Add(this.btOk);
            this.Controls.Add(this.btCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.Name = "frmTrendUpload";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.CancelButton = this.btCancel;
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.CheckedListBox clbDevices;
        private System.Windows.Forms.Label lblFolder;
        private System.Windows.Forms.TextBox txtFolder;
        private System.Windows.Forms.Button btBrowse;
        private System.Windows.Forms.CheckBox chkClearBuffer;
        private System.Windows.Forms.Button btOk;
        private System.Windows.Forms.Button btCancel;
    }
}
