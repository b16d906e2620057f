namespace JALBERIO.FXCommProN2.UI
{
    partial class frmPassthruWizard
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
            this.lblStatus = new System.Windows.Forms.Label();
            this.chkPhysical = new System.Windows.Forms.CheckBox();
            this.clbSubNetDevices = new System.Windows.Forms.CheckedListBox();
            this.btNext = new System.Windows.Forms.Button();
            this.btCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lblStatus.Location = new System.Drawing.Point(12, 12);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(330, 20);
            this.chkPhysical.Location = new System.Drawing.Point(12, 36);
            this.chkPhysical.Name = "chkPhysical";
            this.chkPhysical.Size = new System.Drawing.Size(330, 20);
            this.clbSubNetDevices.Location = new System.Drawing.Point(12, 60);
            this.clbSubNetDevices.Name = "clbSubNetDevices";
            this.clbSubNetDevices.Size = new System.Drawing.Size(330, 120);
            this.clbSubNetDevices.CheckOnClick = true;
            this.btNext.Location = new System.Drawing.Point(186, 190);
            this.btNext.Name = "btNext";
            this.btNext.Size = new System.Drawing.Size(75, 23);
            this.btNext.Click += new System.EventHandler(this.btNext_Click);
            this.btCancel.Location = new System.Drawing.Point(267, 190);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.Click += new System.EventHandler(this.btCancel_Click);
            this.ClientSize = new System.Drawing.Size(354, 224);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.chkPhysical);
            this.Controls.Add(this.clbSubNetDevices);
            this.Controls.Add(this.btNext);
            this.Controls.Add(this.btCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.Name = "frmPassthruWizard";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmPassthruWizard_FormClosing);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.CheckBox chkPhysical;
        private System.Windows.Forms.CheckedListBox clbSubNetDevices;
        private System.Windows.Forms.Button btNext;
        private System.Windows.Forms.Button btCancel;
    }
}
