namespace JALBERIO.FXCommProN2.UI
{
    partial class FrmScan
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
            this.rbSingle = new System.Windows.Forms.RadioButton();
            this.rbRange = new System.Windows.Forms.RadioButton();
            this.nudSingle = new JALBERIO.UI.Controls.NumericUpDown();
            this.nudFrom = new JALBERIO.UI.Controls.NumericUpDown();
            this.nudTo = new JALBERIO.UI.Controls.NumericUpDown();
            this.lblFrom = new System.Windows.Forms.Label();
            this.lblTo = new System.Windows.Forms.Label();
            this.btOk = new System.Windows.Forms.Button();
            this.btCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.rbSingle.Location = new System.Drawing.Point(12, 12);
            this.rbSingle.Name = "rbSingle";
            this.rbSingle.Size = new System.Drawing.Size(140, 20);
            this.rbSingle.CheckedChanged += new System.EventHandler(this.rb_CheckedChanged);
            this.nudSingle.Location = new System.Drawing.Point(160, 12);
            this.nudSingle.Name = "nudSingle";
            this.nudSingle.Size = new System.Drawing.Size(60, 20);
            this.nudSingle.Minimum = 1;
            this.nudSingle.Maximum = 255;
            this.rbRange.Location = new System.Drawing.Point(12, 40);
            this.rbRange.Name = "rbRange";
            this.rbRange.Size = new System.Drawing.Size(140, 20);
            this.rbRange.Checked = true;
            this.rbRange.CheckedChanged += new System.EventHandler(this.rb_CheckedChanged);
            this.lblFrom.Location = new System.Drawing.Point(30, 66);
            this.lblFrom.Name = "lblFrom";
            this.lblFrom.Size = new System.Drawing.Size(60, 20);
            this.nudFrom.Location = new System.Drawing.Point(90, 66);
            this.nudFrom.Name = "nudFrom";
            this.nudFrom.Size = new System.Drawing.Size(60, 20);
            this.nudFrom.Minimum = 1;
            this.nudFrom.Maximum = 255;
            this.lblTo.Location = new System.Drawing.Point(160, 66);
            this.lblTo.Name = "lblTo";
            this.lblTo.Size = new System.Drawing.Size(40, 20);
            this.nudTo.Location = new System.Drawing.Point(200, 66);
            this.nudTo.Name = "nudTo";
            this.nudTo.Size = new System.Drawing.Size(60, 20);
            this.nudTo.Minimum = 1;
            this.nudTo.Maximum = 255;
            this.btOk.Location = new System.Drawing.Point(104, 100);
            this.btOk.Name = "btOk";
            this.btOk.Size = new System.Drawing.Size(75, 23);
            this.btOk.Click += new System.EventHandler(this.btOk_Click);
            this.btCancel.Location = new System.Drawing.Point(185, 100);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ClientSize = new System.Drawing.Size(272, 134);
            this.Controls.Add(this.rbSingle);
            this.Controls.Add(this.rbRange);
            this.Controls.Add(this.nudSingle);
            this.Controls.Add(this.nudFrom);
            this.Controls.Add(this.nudTo);
            this.Controls.Add(this.lblFrom);
            this.Controls.Add(this.lblTo);
            this.Controls.Add(this.btOk);
            this.Controls.Add(this.btCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.Name = "FrmScan";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.AcceptButton = this.btOk;
            this.CancelButton = this.btCancel;
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.RadioButton rbSingle;
        private System.Windows.Forms.RadioButton rbRange;
        private JALBERIO.UI.Controls.NumericUpDown nudSingle;
        private JALBERIO.UI.Controls.NumericUpDown nudFrom;
        private JALBERIO.UI.Controls.NumericUpDown nudTo;
        private System.Windows.Forms.Label lblFrom;
        private System.Windows.Forms.Label lblTo;
        private System.Windows.Forms.Button btOk;
        private System.Windows.Forms.Button btCancel;
    }
}
