namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
    partial class FrmScanReport
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button _btnClose;
        /// <summary>
        /// The panel fills the form and holds every other control, so its size matches ClientSize.
        /// </summary>
        private DevComponents.DotNetBar.PanelEx _panelEx;
        private System.Windows.Forms.Label _label;
        private System.Windows.Forms.GroupBox _groupBox;
        /// <summary>
        /// The three value labels start as "0" until the form's constructor fills them.
        /// </summary>
        private System.Windows.Forms.Label _lbRouterUDPValue;
        private System.Windows.Forms.Label _lbRouterIPValue;
        private System.Windows.Forms.Label _lbIPNetworkNumber;
        private System.Windows.Forms.Label _lbRouterIp;
        private System.Windows.Forms.Label lbUDPPort;
        private System.Windows.Forms.Label _lbNetworkNumberValue;
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components stays null unless the designer adds container-owned components, so only
            // then is there anything extra to dispose.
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
            this._btnClose = new System.Windows.Forms.Button();
            this._panelEx = new DevComponents.DotNetBar.PanelEx();
            this._groupBox = new System.Windows.Forms.GroupBox();
            this._lbNetworkNumberValue = new System.Windows.Forms.Label();
            this._lbRouterUDPValue = new System.Windows.Forms.Label();
            this._lbIPNetworkNumber = new System.Windows.Forms.Label();
            this._lbRouterIPValue = new System.Windows.Forms.Label();
            this.lbUDPPort = new System.Windows.Forms.Label();
            this._lbRouterIp = new System.Windows.Forms.Label();
            this._label = new System.Windows.Forms.Label();
            this._panelEx.SuspendLayout();
            this._groupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // _btnClose
            // 
            this._btnClose.Location = new System.Drawing.Point(212, 186);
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
            this._panelEx.Size = new System.Drawing.Size(292, 228);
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
            this._groupBox.Controls.Add(this._lbNetworkNumberValue);
            this._groupBox.Controls.Add(this._lbRouterUDPValue);
            this._groupBox.Controls.Add(this._lbIPNetworkNumber);
            this._groupBox.Controls.Add(this._lbRouterIPValue);
            this._groupBox.Controls.Add(this.lbUDPPort);
            this._groupBox.Controls.Add(this._lbRouterIp);
            this._groupBox.Location = new System.Drawing.Point(21, 55);
            this._groupBox.Name = "_groupBox";
            this._groupBox.Size = new System.Drawing.Size(258, 112);
            this._groupBox.TabIndex = 2;
            this._groupBox.TabStop = false;
            this._groupBox.Text = "BACnet Network:";
            // 
            // _lbNetworkNumberValue
            // 
            this._lbNetworkNumberValue.AutoSize = true;
            this._lbNetworkNumberValue.Location = new System.Drawing.Point(166, 81);
            this._lbNetworkNumberValue.Name = "_lbNetworkNumberValue";
            this._lbNetworkNumberValue.Size = new System.Drawing.Size(13, 13);
            this._lbNetworkNumberValue.TabIndex = 3;
            this._lbNetworkNumberValue.Text = "0";
            // 
            // _lbRouterUDPValue
            // 
            this._lbRouterUDPValue.AutoSize = true;
            this._lbRouterUDPValue.Location = new System.Drawing.Point(166, 55);
            this._lbRouterUDPValue.Name = "_lbRouterUDPValue";
            this._lbRouterUDPValue.Size = new System.Drawing.Size(13, 13);
            this._lbRouterUDPValue.TabIndex = 3;
            this._lbRouterUDPValue.Text = "0";
            // 
            // _lbIPNetworkNumber
            // 
            this._lbIPNetworkNumber.AutoSize = true;
            this._lbIPNetworkNumber.Location = new System.Drawing.Point(16, 81);
            this._lbIPNetworkNumber.Name = "_lbIPNetworkNumber";
            this._lbIPNetworkNumber.Size = new System.Drawing.Size(134, 13);
            this._lbIPNetworkNumber.TabIndex = 2;
            this._lbIPNetworkNumber.Text = "Network Number (MS/TP):";
            // 
            // _lbRouterIPValue
            // 
            this._lbRouterIPValue.AutoSize = true;
            this._lbRouterIPValue.Location = new System.Drawing.Point(166, 28);
            this._lbRouterIPValue.Name = "_lbRouterIPValue";
            this._lbRouterIPValue.Size = new System.Drawing.Size(13, 13);
            this._lbRouterIPValue.TabIndex = 1;
            this._lbRouterIPValue.Text = "0";
            // 
            // lbUDPPort
            // 
            this.lbUDPPort.AutoSize = true;
            this.lbUDPPort.Location = new System.Drawing.Point(16, 55);
            this.lbUDPPort.Name = "lbUDPPort";
            this.lbUDPPort.Size = new System.Drawing.Size(90, 13);
            this.lbUDPPort.TabIndex = 0;
            this.lbUDPPort.Text = "Router UDP Port:";
            // 
            // _lbRouterIp
            // 
            this._lbRouterIp.AutoSize = true;
            this._lbRouterIp.Location = new System.Drawing.Point(16, 28);
            this._lbRouterIp.Name = "_lbRouterIp";
            this._lbRouterIp.Size = new System.Drawing.Size(95, 13);
            this._lbRouterIp.TabIndex = 0;
            this._lbRouterIp.Text = "Router IP address:";
            // 
            // _label
            // 
            this._label.AutoSize = true;
            this._label.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._label.ForeColor = System.Drawing.Color.Red;
            this._label.Location = new System.Drawing.Point(54, 20);
            this._label.Name = "_label";
            this._label.Size = new System.Drawing.Size(146, 20);
            this._label.TabIndex = 1;
            this._label.Text = "No Device Found";
            // 
            // FrmScanReport
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(292, 228);
            this.Controls.Add(this._panelEx);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmScanReport";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Scan Report";
            this._panelEx.ResumeLayout(false);
            this._panelEx.PerformLayout();
            this._groupBox.ResumeLayout(false);
            this._groupBox.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion

    }
}
