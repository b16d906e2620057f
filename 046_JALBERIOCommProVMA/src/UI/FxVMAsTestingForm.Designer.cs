namespace JALBERIO.CommPro.VMA.UI
{
    partial class FxVMAsTestingForm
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
            this.btnMainCanc = new System.Windows.Forms.Button();
            this.btnMainNext = new System.Windows.Forms.Button();
            this.lblMainDescription = new System.Windows.Forms.Label();
            this.lblLogo = new System.Windows.Forms.Label();
            this.lblMainTitle = new System.Windows.Forms.Label();
            this._btnBack = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this._lbCountDown = new System.Windows.Forms.Label();
            this._lbETC = new System.Windows.Forms.Label();
            this.txtHistory = new System.Windows.Forms.TextBox();
            this.pBar = new System.Windows.Forms.ProgressBar();
            this._btnGo = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnMainCanc
            // 
            this.btnMainCanc.Location = new System.Drawing.Point(0, 0);
            this.btnMainCanc.Name = "btnMainCanc";
            this.btnMainCanc.Size = new System.Drawing.Size(75, 23);
            this.btnMainCanc.TabIndex = 9;
            // 
            // btnMainNext
            // 
            this.btnMainNext.Location = new System.Drawing.Point(0, 0);
            this.btnMainNext.Name = "btnMainNext";
            this.btnMainNext.Size = new System.Drawing.Size(75, 23);
            this.btnMainNext.TabIndex = 8;
            // 
            // lblMainDescription
            // 
            this.lblMainDescription.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.lblMainDescription.Location = new System.Drawing.Point(0, 1);
            this.lblMainDescription.Name = "lblMainDescription";
            this.lblMainDescription.Size = new System.Drawing.Size(490, 60);
            this.lblMainDescription.TabIndex = 3;
            this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Fabrikam Automation S.p.A 2003..2008\r\n  All rights reserved";
            // 
            // lblLogo
            // 
            this.lblLogo.ImageAlign = System.Drawing.ContentAlignment.TopLeft;
            this.lblLogo.Location = new System.Drawing.Point(0, 62);
            this.lblLogo.Name = "lblLogo";
            this.lblLogo.Size = new System.Drawing.Size(235, 260);
            this.lblLogo.TabIndex = 4;
            // 
            // lblMainTitle
            // 
            this.lblMainTitle.AutoSize = true;
            this.lblMainTitle.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.lblMainTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMainTitle.Location = new System.Drawing.Point(-1, 9);
            this.lblMainTitle.Name = "lblMainTitle";
            this.lblMainTitle.Size = new System.Drawing.Size(148, 13);
            this.lblMainTitle.TabIndex = 5;
            this.lblMainTitle.Text = "  FXVMA - Box Flow Test";
            // 
            // _btnBack
            // 
            this._btnBack.Enabled = false;
            this._btnBack.Location = new System.Drawing.Point(235, 331);
            this._btnBack.Name = "_btnBack";
            this._btnBack.Size = new System.Drawing.Size(75, 23);
            this._btnBack.TabIndex = 6;
            this._btnBack.Text = "< Back";
            this._btnBack.UseVisualStyleBackColor = true;
            this._btnBack.Click += new System.EventHandler(this._btnMainBack_Click);
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this._lbCountDown);
            this.panel1.Controls.Add(this._lbETC);
            this.panel1.Controls.Add(this.txtHistory);
            this.panel1.Controls.Add(this.pBar);
            this.panel1.Location = new System.Drawing.Point(0, 62);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(490, 259);
            this.panel1.TabIndex = 7;
            // 
            // _lbCountDown
            // 
            this._lbCountDown.AutoSize = true;
            this._lbCountDown.Location = new System.Drawing.Point(197, 44);
            this._lbCountDown.Name = "_lbCountDown";
            this._lbCountDown.Size = new System.Drawing.Size(0, 13);
            this._lbCountDown.TabIndex = 7;
            // 
            // _lbETC
            // 
            this._lbETC.AutoSize = true;
            this._lbETC.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._lbETC.Location = new System.Drawing.Point(19, 20);
            this._lbETC.Name = "_lbETC";
            this._lbETC.Size = new System.Drawing.Size(163, 13);
            this._lbETC.TabIndex = 6;
            this._lbETC.Text = "Estimated time to complete:";
            // 
            // txtHistory
            // 
            this.txtHistory.BackColor = System.Drawing.Color.White;
            this.txtHistory.Location = new System.Drawing.Point(21, 66);
            this.txtHistory.Multiline = true;
            this.txtHistory.Name = "txtHistory";
            this.txtHistory.ReadOnly = true;
            this.txtHistory.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtHistory.Size = new System.Drawing.Size(449, 174);
            this.txtHistory.TabIndex = 4;
            // 
            // pBar
            // 
            this.pBar.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pBar.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.pBar.Location = new System.Drawing.Point(20, 37);
            this.pBar.Name = "pBar";
            this.pBar.Size = new System.Drawing.Size(452, 20);
            this.pBar.Step = 8;
            this.pBar.TabIndex = 5;
            // 
            // _btnGo
            // 
            this._btnGo.Enabled = false;
            this._btnGo.Location = new System.Drawing.Point(316, 331);
            this._btnGo.Name = "_btnGo";
            this._btnGo.Size = new System.Drawing.Size(75, 23);
            this._btnGo.TabIndex = 6;
            this._btnGo.Text = "Next >";
            this._btnGo.UseVisualStyleBackColor = true;
            this._btnGo.Click += new System.EventHandler(this._btnGo_Click);
            // 
            // _btnCancel
            // 
            this._btnCancel.Enabled = false;
            this._btnCancel.Location = new System.Drawing.Point(397, 331);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 6;
            this._btnCancel.Text = "Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // FxVMAsTestingForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.ClientSize = new System.Drawing.Size(490, 366);
            this.ControlBox = false;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this._btnCancel);
            this.Controls.Add(this._btnGo);
            this.Controls.Add(this._btnBack);
            this.Controls.Add(this.lblMainTitle);
            this.Controls.Add(this.lblLogo);
            this.Controls.Add(this.lblMainDescription);
            this.Controls.Add(this.btnMainNext);
            this.Controls.Add(this.btnMainCanc);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "FxVMAsTestingForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FXVMA Plugin";
            this.Load += new System.EventHandler(this.FxVMAsTestingForm_Load);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FxVMAsTestingForm_FormClosed);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        protected System.Windows.Forms.Button btnMainCanc;
        protected System.Windows.Forms.Button btnMainNext;
        protected System.Windows.Forms.Label lblMainDescription;
        protected System.Windows.Forms.Label lblLogo;
        protected System.Windows.Forms.Label lblMainTitle;
        protected System.Windows.Forms.Button _btnBack;
        protected System.Windows.Forms.Panel panel1;
        protected System.Windows.Forms.Button _btnGo;
        protected System.Windows.Forms.Button _btnCancel;
        private System.Windows.Forms.TextBox txtHistory;
        private System.Windows.Forms.ProgressBar pBar;
        private System.Windows.Forms.Label _lbCountDown;
        private System.Windows.Forms.Label _lbETC;
    }
}
