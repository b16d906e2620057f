namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails
{
    partial class FrmWriteReport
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
            this._btnClose = new System.Windows.Forms.Button();
            this._panelEx = new DevComponents.DotNetBar.PanelEx();
            this._groupBox = new System.Windows.Forms.GroupBox();
            this._lbReasonValue = new System.Windows.Forms.Label();
            this._lbReason = new System.Windows.Forms.Label();
            this._lbPropertyValue = new System.Windows.Forms.Label();
            this._lbPropertyName = new System.Windows.Forms.Label();
            this._label = new System.Windows.Forms.Label();
            this._panelEx.SuspendLayout();
            this._groupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // _btnClose
            // 
            this._btnClose.Location = new System.Drawing.Point(212, 160);
            this._btnClose.Name = "_btnClose";
            this._btnClose.Size = new System.Drawing.Size(67, 25);
            this._btnClose.TabIndex = 0;
            this._btnClose.Text = "Close";
            this._btnClose.UseVisualStyleBackColor = true;
            this._btnClose.Click += new System.EventHandler(this._btnClose_Click);
            // 
            // _panelEx
            // 
            this._panelEx.CanvasColor = System.Drawing.SystemColors.Control;
            this._panelEx.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this._panelEx.Controls.Add(this._groupBox);
            this._panelEx.Controls.Add(this._label);
            this._panelEx.Controls.Add(this._btnClose);
            this._panelEx.Dock = System.Windows.Forms.DockStyle.Fill;
            this._panelEx.Location = new System.Drawing.Point(0, 0);
            this._panelEx.Name = "_panelEx";
            this._panelEx.Size = new System.Drawing.Size(292, 197);
            this._panelEx.Style.Alignment = System.Drawing.StringAlignment.Center;
            this._panelEx.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this._panelEx.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this._panelEx.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this._panelEx.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this._panelEx.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this._panelEx.Style.GradientAngle = 90;
            this._panelEx.TabIndex = 4;
            // 
            // _groupBox
            // 
            this._groupBox.Controls.Add(this._lbReasonValue);
            this._groupBox.Controls.Add(this._lbReason);
            this._groupBox.Controls.Add(this._lbPropertyValue);
            this._groupBox.Controls.Add(this._lbPropertyName);
            this._groupBox.Location = new System.Drawing.Point(21, 55);
            this._groupBox.Name = "_groupBox";
            this._groupBox.Size = new System.Drawing.Size(258, 81);
            this._groupBox.TabIndex = 2;
            this._groupBox.TabStop = false;
            this._groupBox.Text = "BACnet Object:";
            // 
            // _lbReasonValue
            // 
            this._lbReasonValue.AutoSize = true;
            this._lbReasonValue.Location = new System.Drawing.Point(81, 55);
            this._lbReasonValue.Name = "_lbReasonValue";
            this._lbReasonValue.Size = new System.Drawing.Size(0, 13);
            this._lbReasonValue.TabIndex = 3;
            // 
            // _lbReason
            // 
            this._lbReason.AutoSize = true;
            this._lbReason.Location = new System.Drawing.Point(16, 55);
            this._lbReason.Name = "_lbReason";
            this._lbReason.Size = new System.Drawing.Size(47, 13);
            this._lbReason.TabIndex = 2;
            this._lbReason.Text = "Reason:";
            // 
            // _lbPropertyValue
            // 
            this._lbPropertyValue.AutoSize = true;
            this._lbPropertyValue.Location = new System.Drawing.Point(81, 28);
            this._lbPropertyValue.Name = "_lbPropertyValue";
            this._lbPropertyValue.Size = new System.Drawing.Size(0, 13);
            this._lbPropertyValue.TabIndex = 1;
            // 
            // _lbPropertyName
            // 
            this._lbPropertyName.AutoSize = true;
            this._lbPropertyName.Location = new System.Drawing.Point(16, 28);
            this._lbPropertyName.Name = "_lbPropertyName";
            this._lbPropertyName.Size = new System.Drawing.Size(49, 13);
            this._lbPropertyName.TabIndex = 0;
            this._lbPropertyName.Text = "Property:";
            // 
            // _label
            // 
            this._label.AutoSize = true;
            this._label.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._label.ForeColor = System.Drawing.Color.Red;
            this._label.Location = new System.Drawing.Point(54, 20);
            this._label.Name = "_label";
            this._label.Size = new System.Drawing.Size(172, 20);
            this._label.TabIndex = 1;
            this._label.Text = "WriteProperty Failed";
            // 
            // FrmWriteReport
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(292, 197);
            this.Controls.Add(this._panelEx);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmWriteReport";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FrmWriteReport";
            this._panelEx.ResumeLayout(false);
            this._panelEx.PerformLayout();
            this._groupBox.ResumeLayout(false);
            this._groupBox.PerformLayout();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Button _btnClose;
        private DevComponents.DotNetBar.PanelEx _panelEx;
        private System.Windows.Forms.Label _label;
        private System.Windows.Forms.GroupBox _groupBox;
        private System.Windows.Forms.Label _lbReasonValue;
        private System.Windows.Forms.Label _lbReason;
        private System.Windows.Forms.Label _lbPropertyValue;
        private System.Windows.Forms.Label _lbPropertyName;
    }
}
