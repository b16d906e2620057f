namespace JALBERIO.FXCommProN2.UI
{
    partial class frmUploadProgress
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
            this.lvUploads = new System.Windows.Forms.ListView();
            this.colDevice = new System.Windows.Forms.ColumnHeader();
            this.colFile = new System.Windows.Forms.ColumnHeader();
            this.colState = new System.Windows.Forms.ColumnHeader();
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.btClose = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lvUploads.Location = new System.Drawing.Point(12, 12);
            this.lvUploads.Name = "lvUploads";
            this.lvUploads.Size = new System.Drawing.Size(460, 150);
            this.lvUploads.View = System.Windows.Forms.View.Details;
            this.lvUploads.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] { this.colDevice, this.colFile, this.colState });
            this.colDevice.Width = 120;
            this.colFile.Width = 240;
            this.colState.Width = 90;
            this.progressBar.Location = new System.Drawing.Point(12, 170);
            this.progressBar.Name = "progressBar";
            this.progressBar.Size = new System.Drawing.Size(460, 18);
            this.btClose.Location = new System.Drawing.Point(397, 196);
            this.btClose.Name = "btClose";
            this.btClose.Size = new System.Drawing.Size(75, 23);
            this.btClose.Click += new System.EventHandler(this.btClose_Click);
            this.ClientSize = new System.Drawing.Size(484, 230);
            this.Controls.Add(this.lvUploads);
            this.Controls.Add(this.progressBar);
            this.Controls.Add(this.btClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.Name = "frmUploadProgress";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmUploadProgress_FormClosing);
            this.Load += new System.EventHandler(this.frmUploadProgress_Load);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.ListView lvUploads;
        private System.Windows.Forms.ColumnHeader colDevice;
        private System.Windows.Forms.ColumnHeader colFile;
        private System.Windows.Forms.ColumnHeader colState;
        private System.Windows.Forms.ProgressBar progressBar;
        private System.Windows.Forms.Button btClose;
    }
}
