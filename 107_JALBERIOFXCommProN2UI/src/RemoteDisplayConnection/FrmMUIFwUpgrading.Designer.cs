namespace JALBERIO.FXCommProN2.UI.RemoteDisplayConnection
{
    partial class FrmMUIFwUpgrading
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
            this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
            this.txtHistory = new System.Windows.Forms.TextBox();
            this.lblPct = new System.Windows.Forms.Label();
            this.lblFileFwValue = new System.Windows.Forms.Label();
            this.lblDeviceTypeValue = new System.Windows.Forms.Label();
            this.lblDeviceType = new System.Windows.Forms.Label();
            this.lblFileFw = new System.Windows.Forms.Label();
            this.lblAddressValue = new System.Windows.Forms.Label();
            this.lblAddress = new System.Windows.Forms.Label();
            this.btCancel = new System.Windows.Forms.Button();
            this.btStart = new System.Windows.Forms.Button();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.pBar = new System.Windows.Forms.ProgressBar();
            this.panelEx1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // panelEx1
            // 
            this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx1.Controls.Add(this.txtHistory);
            this.panelEx1.Controls.Add(this.lblPct);
            this.panelEx1.Controls.Add(this.lblFileFwValue);
            this.panelEx1.Controls.Add(this.lblDeviceTypeValue);
            this.panelEx1.Controls.Add(this.lblDeviceType);
            this.panelEx1.Controls.Add(this.lblFileFw);
            this.panelEx1.Controls.Add(this.lblAddressValue);
            this.panelEx1.Controls.Add(this.lblAddress);
            this.panelEx1.Controls.Add(this.btCancel);
            this.panelEx1.Controls.Add(this.btStart);
            this.panelEx1.Controls.Add(this.pictureBox3);
            this.panelEx1.Controls.Add(this.pictureBox2);
            this.panelEx1.Controls.Add(this.pictureBox1);
            this.panelEx1.Controls.Add(this.pBar);
            this.panelEx1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelEx1.Location = new System.Drawing.Point(0, 0);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new System.Drawing.Size(621, 370);
            this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 7;
            // 
            // txtHistory
            // 
            this.txtHistory.Location = new System.Drawing.Point(21, 193);
            this.txtHistory.Multiline = true;
            this.txtHistory.Name = "txtHistory";
            this.txtHistory.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtHistory.Size = new System.Drawing.Size(587, 136);
            this.txtHistory.TabIndex = 0;
            // 
            // lblPct
            // 
            this.lblPct.AutoSize = true;
            this.lblPct.BackColor = System.Drawing.Color.White;
            this.lblPct.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPct.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.lblPct.Location = new System.Drawing.Point(301, 168);
            this.lblPct.Name = "lblPct";
            this.lblPct.Size = new System.Drawing.Size(0, 13);
            this.lblPct.TabIndex = 20;
            // 
            // lblFileFwValue
            // 
            this.lblFileFwValue.AutoSize = true;
            this.lblFileFwValue.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.lblFileFwValue.Location = new System.Drawing.Point(115, 140);
            this.lblFileFwValue.Name = "lblFileFwValue";
            this.lblFileFwValue.Size = new System.Drawing.Size(74, 13);
            this.lblFileFwValue.TabIndex = 18;
            this.lblFileFwValue.Text = "lblFileFwValue";
            // 
            // lblDeviceTypeValue
            // 
            this.lblDeviceTypeValue.AutoSize = true;
            this.lblDeviceTypeValue.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.lblDeviceTypeValue.Location = new System.Drawing.Point(115, 113);
            this.lblDeviceTypeValue.Name = "lblDeviceTypeValue";
            this.lblDeviceTypeValue.Size = new System.Drawing.Size(100, 13);
            this.lblDeviceTypeValue.TabIndex = 17;
            this.lblDeviceTypeValue.Text = "lbDeviceTypeValue";
            // 
            // lblDeviceType
            // 
            this.lblDeviceType.AutoSize = true;
            this.lblDeviceType.Location = new System.Drawing.Point(18, 113);
            this.lblDeviceType.Name = "lblDeviceType";
            this.lblDeviceType.Size = new System.Drawing.Size(75, 13);
            this.lblDeviceType.TabIndex = 16;
            this.lblDeviceType.Text = "lblDeviceType";
            // 
            // lblFileFw
            // 
            this.lblFileFw.AutoSize = true;
            this.lblFileFw.Location = new System.Drawing.Point(18, 140);
            this.lblFileFw.Name = "lblFileFw";
            this.lblFileFw.Size = new System.Drawing.Size(47, 13);
            this.lblFileFw.TabIndex = 15;
            this.lblFileFw.Text = "lblFileFw";
            // 
            // lblAddressValue
            // 
            this.lblAddressValue.AutoSize = true;
            this.lblAddressValue.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.lblAddressValue.Location = new System.Drawing.Point(115, 87);
            this.lblAddressValue.Name = "lblAddressValue";
            this.lblAddressValue.Size = new System.Drawing.Size(82, 13);
            this.lblAddressValue.TabIndex = 14;
            this.lblAddressValue.Text = "lblAddressValue";
            // 
            // lblAddress
            // 
            this.lblAddress.AutoSize = true;
            this.lblAddress.Location = new System.Drawing.Point(18, 87);
            this.lblAddress.Name = "lblAddress";
            this.lblAddress.Size = new System.Drawing.Size(55, 13);
            this.lblAddress.TabIndex = 13;
            this.lblAddress.Text = "lblAddress";
            // 
            // btCancel
            // 
            this.btCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btCancel.Location = new System.Drawing.Point(534, 335);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.TabIndex = 2;
            this.btCancel.Text = "btCancel";
            this.btCancel.UseVisualStyleBackColor = true;
            this.btCancel.Click += new System.EventHandler(this.btCancel_Click);
            // 
            // btStart
            // 
            this.btStart.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btStart.AutoSize = true;
            this.btStart.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btStart.Location = new System.Drawing.Point(453, 335);
            this.btStart.Name = "btStart";
            this.btStart.Size = new System.Drawing.Size(75, 23);
            this.btStart.TabIndex = 0;
            this.btStart.Text = "btStart";
            this.btStart.UseVisualStyleBackColor = true;
            this.btStart.Click += new System.EventHandler(this.btStart_Click);
            // 
            // pictureBox3
            // 
            this.pictureBox3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox3.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources._03_ToolName;
            this.pictureBox3.Location = new System.Drawing.Point(349, 0);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new System.Drawing.Size(270, 75);
            this.pictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 6;
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox2.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources._02_ResizableArea;
            this.pictureBox2.Location = new System.Drawing.Point(208, 0);
            this.pictureBox2.MinimumSize = new System.Drawing.Size(30, 75);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(143, 75);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 5;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources._01_Logo;
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(210, 75);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 4;
            this.pictureBox1.TabStop = false;
            // 
            // pBar
            // 
            this.pBar.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pBar.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.pBar.Location = new System.Drawing.Point(19, 165);
            this.pBar.Name = "pBar";
            this.pBar.Size = new System.Drawing.Size(590, 20);
            this.pBar.TabIndex = 3;
            // 
            // FrmMUIFwUpgrading
            // 
            this.AcceptButton = this.btStart;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btCancel;
            this.ClientSize = new System.Drawing.Size(621, 370);
            this.Controls.Add(this.panelEx1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmMUIFwUpgrading";
            this.ShowInTaskbar = false;
            this.Text = "FrmMUIFwUpgrading";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FrmMUIFwUpgrading_FormClosed);
            this.Shown += new System.EventHandler(this.FrmMUIFwUpgrading_Shown);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmMUIFwUpgrading_FormClosing);
            this.panelEx1.ResumeLayout(false);
            this.panelEx1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private DevComponents.DotNetBar.PanelEx panelEx1;
        private System.Windows.Forms.Label lblFileFwValue;
        private System.Windows.Forms.Label lblDeviceTypeValue;
        private System.Windows.Forms.Label lblDeviceType;
        private System.Windows.Forms.Label lblFileFw;
        private System.Windows.Forms.Label lblAddressValue;
        private System.Windows.Forms.Label lblAddress;
        private System.Windows.Forms.Button btCancel;
        private System.Windows.Forms.Button btStart;
        private System.Windows.Forms.PictureBox pictureBox3;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.ProgressBar pBar;
        private System.Windows.Forms.Label lblPct;
        private System.Windows.Forms.TextBox txtHistory;
    }
}
