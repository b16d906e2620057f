namespace JALBERIO.FX.UI.BACnet
{
    partial class AddRangeFrm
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

        private void InitializeComponent()
        {
            this.lblObjects = new System.Windows.Forms.Label();
            this.numObjects = new System.Windows.Forms.NumericUpDown();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.numObjects)).BeginInit();
            this.SuspendLayout();
            // 
            // lblObjects
            // 
            this.lblObjects.AutoSize = true;
            this.lblObjects.Location = new System.Drawing.Point(12, 16);
            this.lblObjects.Name = "lblObjects";
            this.lblObjects.Text = "Number of objects:";
            // 
            // numObjects
            // 
            this.numObjects.Location = new System.Drawing.Point(130, 12);
            this.numObjects.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.numObjects.Maximum = new decimal(new int[] { 100, 0, 0, 0 });
            this.numObjects.Name = "numObjects";
            this.numObjects.Size = new System.Drawing.Size(60, 20);
            this.numObjects.TabIndex = 0;
            this.numObjects.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(34, 48);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 1;
            this.btnOk.Text = "OK";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(115, 48);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            // 
            // AddRangeFrm
            // 
            this.AcceptButton = this.btnOk;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(204, 83);
            this.Controls.Add(this.lblObjects);
            this.Controls.Add(this.numObjects);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AddRangeFrm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Add range";
            ((System.ComponentModel.ISupportInitialize)(this.numObjects)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label lblObjects;
        private System.Windows.Forms.NumericUpDown numObjects;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;
    }
}
