using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.CommPro.VMA.UI
{
	partial class FxVMAsTestParamsForm
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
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
            this.btnMainCanc = new System.Windows.Forms.Button();
            this.btnMainNext = new System.Windows.Forms.Button();
            this.lblMainDescription = new System.Windows.Forms.Label();
            this.lblLogo = new System.Windows.Forms.Label();
            this.lblMainTitle = new System.Windows.Forms.Label();
            this._btnBack = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this._txtEstimatedTestDuration = new System.Windows.Forms.TextBox();
            this._txtTestStrokeTime = new System.Windows.Forms.TextBox();
            this._cmbTestSteps = new System.Windows.Forms.ComboBox();
            this._cmbTestType = new System.Windows.Forms.ComboBox();
            this._lbEstimateDuration = new System.Windows.Forms.Label();
            this._lbStroketime = new System.Windows.Forms.Label();
            this._lbTestSteps = new System.Windows.Forms.Label();
            this._lbTestType = new System.Windows.Forms.Label();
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
            this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Northwind Automation Ltd 2003..2008\r\n  All rights re" +
                "served";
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
            this._btnBack.Location = new System.Drawing.Point(241, 331);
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
            this.panel1.Controls.Add(this._txtEstimatedTestDuration);
            this.panel1.Controls.Add(this._txtTestStrokeTime);
            this.panel1.Controls.Add(this._cmbTestSteps);
            this.panel1.Controls.Add(this._cmbTestType);
            this.panel1.Controls.Add(this._lbEstimateDuration);
            this.panel1.Controls.Add(this._lbStroketime);
            this.panel1.Controls.Add(this._lbTestSteps);
            this.panel1.Controls.Add(this._lbTestType);
            this.panel1.Location = new System.Drawing.Point(0, 62);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(490, 259);
            this.panel1.TabIndex = 7;
            // 
            // _txtEstimatedTestDuration
            // 
            this._txtEstimatedTestDuration.Location = new System.Drawing.Point(31, 194);
            this._txtEstimatedTestDuration.Name = "_txtEstimatedTestDuration";
            this._txtEstimatedTestDuration.ReadOnly = true;
            this._txtEstimatedTestDuration.Size = new System.Drawing.Size(184, 20);
            this._txtEstimatedTestDuration.TabIndex = 2;
            // 
            // _txtTestStrokeTime
            // 
            this._txtTestStrokeTime.Location = new System.Drawing.Point(31, 144);
            this._txtTestStrokeTime.Name = "_txtTestStrokeTime";
            this._txtTestStrokeTime.Size = new System.Drawing.Size(184, 20);
            this._txtTestStrokeTime.TabIndex = 2;
            this._txtTestStrokeTime.TextChanged += new System.EventHandler(this._txtTestStrokeTime_TextChanged);
            // 
            // _cmbTestSteps
            // 
            this._cmbTestSteps.FormattingEnabled = true;
            this._cmbTestSteps.Location = new System.Drawing.Point(31, 96);
            this._cmbTestSteps.Name = "_cmbTestSteps";
            this._cmbTestSteps.Size = new System.Drawing.Size(185, 21);
            this._cmbTestSteps.TabIndex = 1;
            this._cmbTestSteps.SelectedIndexChanged += new System.EventHandler(this._cmbTestSteps_SelectedIndexChanged);
            // 
            // _cmbTestType
            // 
            this._cmbTestType.FormattingEnabled = true;
            this._cmbTestType.Location = new System.Drawing.Point(31, 46);
            this._cmbTestType.Name = "_cmbTestType";
            this._cmbTestType.Size = new System.Drawing.Size(185, 21);
            this._cmbTestType.TabIndex = 1;
            this._cmbTestType.SelectedIndexChanged += new System.EventHandler(this._cmbTestType_SelectedIndexChanged);
            // 
            // _lbEstimateDuration
            // 
            this._lbEstimateDuration.AutoSize = true;
            this._lbEstimateDuration.Location = new System.Drawing.Point(28, 179);
            this._lbEstimateDuration.Name = "_lbEstimateDuration";
            this._lbEstimateDuration.Size = new System.Drawing.Size(117, 13);
            this._lbEstimateDuration.TabIndex = 0;
            this._lbEstimateDuration.Text = "Estimated test duration:";
            // 
            // _lbStroketime
            // 
            this._lbStroketime.AutoSize = true;
            this._lbStroketime.Location = new System.Drawing.Point(28, 129);
            this._lbStroketime.Name = "_lbStroketime";
            this._lbStroketime.Size = new System.Drawing.Size(140, 13);
            this._lbStroketime.TabIndex = 0;
            this._lbStroketime.Text = "Test Stroke Time (seconds):";
            // 
            // _lbTestSteps
            // 
            this._lbTestSteps.AutoSize = true;
            this._lbTestSteps.Location = new System.Drawing.Point(28, 81);
            this._lbTestSteps.Name = "_lbTestSteps";
            this._lbTestSteps.Size = new System.Drawing.Size(61, 13);
            this._lbTestSteps.TabIndex = 0;
            this._lbTestSteps.Text = "Test Steps:";
            // 
            // _lbTestType
            // 
            this._lbTestType.AutoSize = true;
            this._lbTestType.Location = new System.Drawing.Point(28, 31);
            this._lbTestType.Name = "_lbTestType";
            this._lbTestType.Size = new System.Drawing.Size(58, 13);
            this._lbTestType.TabIndex = 0;
            this._lbTestType.Text = "Test Type:";
            // 
            // _btnGo
            // 
            this._btnGo.Enabled = false;
            this._btnGo.Location = new System.Drawing.Point(322, 331);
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
            this._btnCancel.Location = new System.Drawing.Point(403, 331);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 6;
            this._btnCancel.Text = "Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // FxVMAsTestParamsForm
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
            this.Name = "FxVMAsTestParamsForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FXVMA Plugin";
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
        private System.Windows.Forms.TextBox _txtTestStrokeTime;
        private System.Windows.Forms.ComboBox _cmbTestSteps;
        private System.Windows.Forms.ComboBox _cmbTestType;
        private System.Windows.Forms.Label _lbEstimateDuration;
        private System.Windows.Forms.Label _lbStroketime;
        private System.Windows.Forms.Label _lbTestSteps;
        private System.Windows.Forms.Label _lbTestType;
        private System.Windows.Forms.TextBox _txtEstimatedTestDuration;
	}
}
