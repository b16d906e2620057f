namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
    partial class ScanEntireNetworkForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private DevComponents.DotNetBar.PanelEx _panelEx;
        private System.Windows.Forms.GroupBox _groupBox;
        /// <summary>
        /// This text and the group box caption are replaced with localized text in _init.
        /// </summary>
        private System.Windows.Forms.Label _lbReason;
        /// <summary>
        /// The "XX" placeholder is replaced in _init with the computed minutes.
        /// </summary>
        private System.Windows.Forms.Label _lbApproximatelyTime;
        private System.Windows.Forms.Button _BtnNo;
        private System.Windows.Forms.Button _btnYes;
        private System.Windows.Forms.Label label2;
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components stays null unless the designer adds container-owned components.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this._panelEx = new DevComponents.DotNetBar.PanelEx();
            this._BtnNo = new System.Windows.Forms.Button();
            this._btnYes = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this._groupBox = new System.Windows.Forms.GroupBox();
            this._lbApproximatelyTime = new System.Windows.Forms.Label();
            this._lbReason = new System.Windows.Forms.Label();
            this._panelEx.SuspendLayout();
            this._groupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // _panelEx
            // 
            this._panelEx.CanvasColor = System.Drawing.SystemColors.Control;
            this._panelEx.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this._panelEx.Controls.Add(this._BtnNo);
            this._panelEx.Controls.Add(this._btnYes);
            this._panelEx.Controls.Add(this.label2);
            this._panelEx.Controls.Add(this._groupBox);
            this._panelEx.Dock = System.Windows.Forms.DockStyle.Fill;
            this._panelEx.Location = new System.Drawing.Point(0, 0);
            this._panelEx.Name = "_panelEx";
            this._panelEx.Size = new System.Drawing.Size(448, 197);
            this._panelEx.Style.Alignment = System.Drawing.StringAlignment.Center;
            this._panelEx.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this._panelEx.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this._panelEx.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this._panelEx.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this._panelEx.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this._panelEx.Style.GradientAngle = 90;
            this._panelEx.TabIndex = 4;
            // 
            // _BtnNo
            // 
            this._BtnNo.Location = new System.Drawing.Point(265, 150);
            this._BtnNo.Name = "_BtnNo";
            this._BtnNo.Size = new System.Drawing.Size(75, 23);
            this._BtnNo.TabIndex = 4;
            this._BtnNo.Text = "&No";
            this._BtnNo.UseVisualStyleBackColor = true;
            this._BtnNo.Click += new System.EventHandler(this._BtnNo_Click);
            // 
            // _btnYes
            // 
            this._btnYes.Location = new System.Drawing.Point(90, 150);
            this._btnYes.Name = "_btnYes";
            this._btnYes.Size = new System.Drawing.Size(75, 23);
            this._btnYes.TabIndex = 3;
            this._btnYes.Text = "&Yes";
            this._btnYes.UseVisualStyleBackColor = true;
            this._btnYes.Click += new System.EventHandler(this._btnYes_Click);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(138, 120);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(163, 13);
            this.label2.TabIndex = 2;
            this.label2.Text = "Are you sure you want proceed ?";
            // 
            // _groupBox
            // 
            this._groupBox.Controls.Add(this._lbApproximatelyTime);
            this._groupBox.Controls.Add(this._lbReason);
            this._groupBox.Location = new System.Drawing.Point(21, 12);
            this._groupBox.Name = "_groupBox";
            this._groupBox.Size = new System.Drawing.Size(415, 90);
            this._groupBox.TabIndex = 2;
            this._groupBox.TabStop = false;
            this._groupBox.Text = "Warning:";
            // 
            // _lbApproximatelyTime
            // 
            this._lbApproximatelyTime.AutoSize = true;
            this._lbApproximatelyTime.Location = new System.Drawing.Point(20, 54);
            this._lbApproximatelyTime.Name = "_lbApproximatelyTime";
            this._lbApproximatelyTime.Size = new System.Drawing.Size(314, 13);
            this._lbApproximatelyTime.TabIndex = 2;
            this._lbApproximatelyTime.Text = "This operation could take approximately XX minutes to complete. ";
            // 
            // _lbReason
            // 
            this._lbReason.AutoSize = true;
            this._lbReason.Location = new System.Drawing.Point(20, 31);
            this._lbReason.Name = "_lbReason";
            this._lbReason.Size = new System.Drawing.Size(286, 13);
            this._lbReason.TabIndex = 2;
            this._lbReason.Text = "You have selected to discovery all devices on the network.";
            // 
            // ScanEntireNetworkForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(448, 197);
            this.Controls.Add(this._panelEx);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ScanEntireNetworkForm";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Discovery Master and Slave on the Network";
            this._panelEx.ResumeLayout(false);
            this._panelEx.PerformLayout();
            this._groupBox.ResumeLayout(false);
            this._groupBox.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion

        
    }
}
