namespace JALBERIO.FXCommProBacNet.UI.Application.Session
{
    partial class frmSession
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSession));
            this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
            this.lstvReport = new System.Windows.Forms.ListView();
            this.btnOk_Abort = new System.Windows.Forms.Button();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.picComputer = new System.Windows.Forms.PictureBox();
            this._OperationProgressBar = new System.Windows.Forms.ProgressBar();
            this.osProgress = new JALBERIO.UI.UserControls.DoubleBufferProgressBar();
            this.picNetwork = new System.Windows.Forms.PictureBox();
            this.panelEx1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picComputer)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picNetwork)).BeginInit();
            this.SuspendLayout();
            // 
            // panelEx1
            // 
            this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx1.Controls.Add(this.lstvReport);
            this.panelEx1.Controls.Add(this.btnOk_Abort);
            this.panelEx1.Controls.Add(this.pictureBox3);
            this.panelEx1.Controls.Add(this.pictureBox2);
            this.panelEx1.Controls.Add(this.pictureBox1);
            this.panelEx1.Controls.Add(this.picComputer);
            this.panelEx1.Controls.Add(this._OperationProgressBar);
            this.panelEx1.Controls.Add(this.osProgress);
            this.panelEx1.Controls.Add(this.picNetwork);
            this.panelEx1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelEx1.Location = new System.Drawing.Point(0, 0);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new System.Drawing.Size(691, 395);
            this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 5;
            // 
            // lstvReport
            // 
            this.lstvReport.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstvReport.Location = new System.Drawing.Point(16, 213);
            this.lstvReport.MultiSelect = false;
            this.lstvReport.Name = "lstvReport";
            this.lstvReport.Size = new System.Drawing.Size(665, 149);
            this.lstvReport.TabIndex = 8;
            this.lstvReport.UseCompatibleStateImageBehavior = false;
            // 
            // btnOk_Abort
            // 
            this.btnOk_Abort.Location = new System.Drawing.Point(612, 368);
            this.btnOk_Abort.Name = "btnOk_Abort";
            this.btnOk_Abort.Size = new System.Drawing.Size(69, 24);
            this.btnOk_Abort.TabIndex = 7;
            this.btnOk_Abort.UseVisualStyleBackColor = true;
            // 
            // pictureBox3
            // 
            this.pictureBox3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox3.Image = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources._03_ToolName;
            this.pictureBox3.Location = new System.Drawing.Point(419, 0);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new System.Drawing.Size(272, 75);
            this.pictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 6;
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox2.Image = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources._02_ResizableArea;
            this.pictureBox2.Location = new System.Drawing.Point(208, 0);
            this.pictureBox2.MinimumSize = new System.Drawing.Size(30, 75);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(213, 75);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 5;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources._01_Logo;
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(210, 75);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 4;
            this.pictureBox1.TabStop = false;
            // 
            // picComputer
            // 
            this.picComputer.Image = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.computer;
            this.picComputer.Location = new System.Drawing.Point(16, 114);
            this.picComputer.Name = "picComputer";
            this.picComputer.Size = new System.Drawing.Size(74, 72);
            this.picComputer.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picComputer.TabIndex = 1;
            this.picComputer.TabStop = false;
            // 
            // _OperationProgressBar
            // 
            this._OperationProgressBar.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this._OperationProgressBar.Location = new System.Drawing.Point(16, 187);
            this._OperationProgressBar.Name = "_OperationProgressBar";
            this._OperationProgressBar.Size = new System.Drawing.Size(665, 20);
            this._OperationProgressBar.TabIndex = 3;
            this._OperationProgressBar.Visible = false;
            // 
            // osProgress
            // 
            this.osProgress.AutoProgress = true;
            this.osProgress.AutoProgressSpeed = 180;
            this.osProgress.ForeColor = System.Drawing.Color.Transparent;
            this.osProgress.Location = new System.Drawing.Point(104, 141);
            this.osProgress.Name = "osProgress";
            this.osProgress.NormalImage = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Blue_Gray;
            this.osProgress.PointImage = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Blue_Ball;
            this.osProgress.Position = 1;
            this.osProgress.ProgressStyle = JALBERIO.UI.UserControls.NeverEndProgressBar.OSProgressStyleConstants.Continuous;
            this.osProgress.ProgressType = JALBERIO.UI.UserControls.NeverEndProgressBar.OSProgressTypeConstants.Graphic;
            this.osProgress.Size = new System.Drawing.Size(504, 18);
            this.osProgress.TabIndex = 0;
            this.osProgress.Visible = false;
            // 
            // picNetwork
            // 
            this.picNetwork.Image = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.network;
            this.picNetwork.Location = new System.Drawing.Point(625, 123);
            this.picNetwork.Name = "picNetwork";
            this.picNetwork.Size = new System.Drawing.Size(55, 55);
            this.picNetwork.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picNetwork.TabIndex = 2;
            this.picNetwork.TabStop = false;
            // 
            // frmSession
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(691, 395);
            this.Controls.Add(this.panelEx1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "frmSession";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "frmSession";
            this.panelEx1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picComputer)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picNetwork)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private DevComponents.DotNetBar.PanelEx panelEx1;
        private System.Windows.Forms.Button btnOk_Abort;
        private System.Windows.Forms.PictureBox pictureBox3;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.PictureBox picComputer;
        private System.Windows.Forms.ProgressBar _OperationProgressBar;
        private JALBERIO.UI.UserControls.DoubleBufferProgressBar osProgress;
        private System.Windows.Forms.PictureBox picNetwork;
        private System.Windows.Forms.ListView lstvReport;
    }
}
