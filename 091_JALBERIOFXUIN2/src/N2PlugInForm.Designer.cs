namespace JALBERIO.FX.UI.N2
{
    partial class N2PlugInForm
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
            this.tabControl = new System.Windows.Forms.TabControl();
            this.tabPageStandardPoints = new System.Windows.Forms.TabPage();
            this.tabPageCustomPoints = new System.Windows.Forms.TabPage();
            this.gridStandardPoint = new JALBERIO.FX.UI.N2.GridStandardPoint();
            this.gridCustomPoint = new JALBERIO.FX.UI.N2.GridCustomPoint();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnRecalculate = new System.Windows.Forms.Button();
            this.btnSummary = new System.Windows.Forms.Button();
            this.tabControl.SuspendLayout();
            this.tabPageStandardPoints.SuspendLayout();
            this.tabPageCustomPoints.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControl
            // 
            this.tabControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl.Controls.Add(this.tabPageStandardPoints);
            this.tabControl.Controls.Add(this.tabPageCustomPoints);
            this.tabControl.Location = new System.Drawing.Point(8, 8);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new System.Drawing.Size(785, 393);
            this.tabControl.TabIndex = 0;
            // 
            // tabPageStandardPoints
            // 
            this.tabPageStandardPoints.Controls.Add(this.gridStandardPoint);
            this.tabPageStandardPoints.Name = "tabPageStandardPoints";
            this.tabPageStandardPoints.Text = "Standard Points";
            // 
            // tabPageCustomPoints
            // 
            this.tabPageCustomPoints.Controls.Add(this.gridCustomPoint);
            this.tabPageCustomPoints.Name = "tabPageCustomPoints";
            this.tabPageCustomPoints.Text = "Custom Points";
            // 
            // gridCustomPoint
            // 
            this.gridCustomPoint.AllowUserToAddRows = false;
            this.gridCustomPoint.AllowUserToDeleteRows = false;
            this.gridCustomPoint.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridCustomPoint.Name = "gridCustomPoint";
            this.gridCustomPoint.RowHeadersVisible = false;
            // 
            // btnSummary
            // 
            this.btnSummary.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnSummary.Location = new System.Drawing.Point(8, 409);
            this.btnSummary.Name = "btnSummary";
            this.btnSummary.Size = new System.Drawing.Size(90, 23);
            this.btnSummary.Text = "Summary...";
            this.btnSummary.Click += new System.EventHandler(this.btnSummary_Click);
            // 
            // btnRecalculate
            // 
            this.btnRecalculate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnRecalculate.Location = new System.Drawing.Point(104, 409);
            this.btnRecalculate.Name = "btnRecalculate";
            this.btnRecalculate.Size = new System.Drawing.Size(120, 23);
            this.btnRecalculate.Text = "Recalculate Addresses";
            this.btnRecalculate.Click += new System.EventHandler(this.btnRecalculate_Click);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(637, 409);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Location = new System.Drawing.Point(718, 409);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // N2PlugInForm
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(801, 440);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.btnSummary);
            this.Controls.Add(this.btnRecalculate);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.MinimizeBox = false;
            this.Name = "N2PlugInForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.tabControl.ResumeLayout(false);
            this.tabPageStandardPoints.ResumeLayout(false);
            this.tabPageCustomPoints.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.TabControl tabControl;
        private System.Windows.Forms.TabPage tabPageStandardPoints;
        private System.Windows.Forms.TabPage tabPageCustomPoints;
        private JALBERIO.FX.UI.N2.GridStandardPoint gridStandardPoint;
        private JALBERIO.FX.UI.N2.GridCustomPoint gridCustomPoint;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnRecalculate;
        private System.Windows.Forms.Button btnSummary;
    }
}
