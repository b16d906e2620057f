namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class PointPageSelector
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
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.selector = new JALBERIO.FX.Displays.UI.Controls.PointsPagesExplorer();
            this.chkAutomaticFitting = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(574, 498);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOk
            // 
            this.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnOk.Enabled = false;
            this.btnOk.Location = new System.Drawing.Point(493, 498);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 3;
            this.btnOk.Text = "&Ok";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // selector
            // 
            this.selector.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.selector.Location = new System.Drawing.Point(7, 8);
            this.selector.Name = "selector";
            this.selector.Size = new System.Drawing.Size(642, 480);
            this.selector.TabIndex = 0;
            this.selector.SelectionChanged += new System.EventHandler(this.applicationButtonTargetExplorer1_SelectionChanged);
            // 
            // chkAutomaticFitting
            // 
            this.chkAutomaticFitting.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chkAutomaticFitting.AutoSize = true;
            this.chkAutomaticFitting.Checked = true;
            this.chkAutomaticFitting.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkAutomaticFitting.Location = new System.Drawing.Point(7, 498);
            this.chkAutomaticFitting.Name = "chkAutomaticFitting";
            this.chkAutomaticFitting.Size = new System.Drawing.Size(107, 17);
            this.chkAutomaticFitting.TabIndex = 5;
            this.chkAutomaticFitting.Text = "Automatic Fitting";
            this.chkAutomaticFitting.UseVisualStyleBackColor = true;
            this.chkAutomaticFitting.CheckedChanged += new System.EventHandler(this.chkAutomaticFitting_CheckedChanged);
            // 
            // PointPageSelector
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(657, 529);
            this.Controls.Add(this.chkAutomaticFitting);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.selector);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.MinimumSize = new System.Drawing.Size(200, 200);
            this.Name = "PointPageSelector";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Select Target";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.CheckBox chkAutomaticFitting;
		private PointsPagesExplorer selector;
    }
}
