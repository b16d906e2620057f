using System;
using System.Windows.Forms;
using System.Drawing;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.UI
{
    partial class FxVMAsResultsForm
    {
        private System.ComponentModel.IContainer components = null;

        protected System.Windows.Forms.Button btnMainCanc;
        protected System.Windows.Forms.Button btnMainNext;
        protected System.Windows.Forms.Label lblMainDescription;
        protected System.Windows.Forms.Label lblLogo;
        protected System.Windows.Forms.Label lblMainTitle;
        protected System.Windows.Forms.Button _btnMainBack;
        protected System.Windows.Forms.Panel panel1;
        protected System.Windows.Forms.Button _btnGo;
        protected System.Windows.Forms.Button _btnCancel;
        private System.Windows.Forms.DataGridView _dgResult;
        private Label _lblTestSum;
        private int _decimalDigitValue = 3;
        private Button _btnSaveToFile;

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
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            this.btnMainCanc = new System.Windows.Forms.Button();
            this.btnMainNext = new System.Windows.Forms.Button();
            this.lblMainDescription = new System.Windows.Forms.Label();
            this.lblLogo = new System.Windows.Forms.Label();
            this.lblMainTitle = new System.Windows.Forms.Label();
            this._btnMainBack = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this._btnSaveToFile = new System.Windows.Forms.Button();
            this._lblTestSum = new System.Windows.Forms.Label();
            this._dgResult = new System.Windows.Forms.DataGridView();
            this._btnGo = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._dgResult)).BeginInit();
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
            this.lblMainDescription.Size = new System.Drawing.Size(704, 60);
            this.lblMainDescription.TabIndex = 3;
            this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Northwind Instruments 2003..2008\r\n  All rights re" +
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
            // _btnMainBack
            // 
            this._btnMainBack.Enabled = false;
            this._btnMainBack.Location = new System.Drawing.Point(545, 331);
            this._btnMainBack.Name = "_btnMainBack";
            this._btnMainBack.Size = new System.Drawing.Size(75, 23);
            this._btnMainBack.TabIndex = 6;
            this._btnMainBack.Text = "< Back";
            this._btnMainBack.UseVisualStyleBackColor = true;
            this._btnMainBack.Click += new System.EventHandler(this._btnMainBack_Click);
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this._btnSaveToFile);
            this.panel1.Controls.Add(this._lblTestSum);
            this.panel1.Controls.Add(this._dgResult);
            this.panel1.Location = new System.Drawing.Point(0, 62);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(704, 259);
            this.panel1.TabIndex = 7;
            // 
            // _btnSaveToFile
            // 
            this._btnSaveToFile.Location = new System.Drawing.Point(563, 224);
            this._btnSaveToFile.Name = "_btnSaveToFile";
            this._btnSaveToFile.Size = new System.Drawing.Size(137, 23);
            this._btnSaveToFile.TabIndex = 11;
            this._btnSaveToFile.Text = "Save to file";
            this._btnSaveToFile.UseVisualStyleBackColor = true;
            this._btnSaveToFile.Click += new System.EventHandler(this._btnSaveToFile_Click);
            // 
            // _lblTestSum
            // 
            this._lblTestSum.AutoSize = true;
            this._lblTestSum.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._lblTestSum.Location = new System.Drawing.Point(0, 6);
            this._lblTestSum.Name = "_lblTestSum";
            this._lblTestSum.Size = new System.Drawing.Size(84, 13);
            this._lblTestSum.TabIndex = 10;
            this._lblTestSum.Text = "Test summary";
            // 
            // _dgResult
            // 
            this._dgResult.AllowUserToAddRows = false;
            this._dgResult.AllowUserToDeleteRows = false;
            this._dgResult.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this._dgResult.BackgroundColor = System.Drawing.Color.White;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this._dgResult.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this._dgResult.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this._dgResult.Location = new System.Drawing.Point(3, 26);
            this._dgResult.Name = "_dgResult";
            this._dgResult.RowHeadersVisible = false;
            this._dgResult.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this._dgResult.Size = new System.Drawing.Size(696, 189);
            this._dgResult.TabIndex = 0;
            // 
            // _btnGo
            // 
            this._btnGo.Enabled = false;
            this._btnGo.Location = new System.Drawing.Point(626, 331);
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
            this._btnCancel.Location = new System.Drawing.Point(345, 331);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 6;
            this._btnCancel.Text = "Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Visible = false;
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // FxVMAsResultsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.ClientSize = new System.Drawing.Size(704, 366);
            this.ControlBox = false;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this._btnCancel);
            this.Controls.Add(this._btnGo);
            this.Controls.Add(this._btnMainBack);
            this.Controls.Add(this.lblMainTitle);
            this.Controls.Add(this.lblLogo);
            this.Controls.Add(this.lblMainDescription);
            this.Controls.Add(this.btnMainNext);
            this.Controls.Add(this.btnMainCanc);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "FxVMAsResultsForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FXVMA Plugin";
            this.Load += new System.EventHandler(this.FxVMAsResultsForm_Load);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._dgResult)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

    }
}
