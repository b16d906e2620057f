using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace IOMetaAppFilesMaker
{
    partial class frmMain
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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
            this.lblAppXM07Path = new System.Windows.Forms.Label();
            this.btnBrowseXM07 = new System.Windows.Forms.Button();
            this.lblXM07 = new System.Windows.Forms.Label();
            this.lblXM14 = new System.Windows.Forms.Label();
            this.btnBrowseXM14 = new System.Windows.Forms.Button();
            this.lblAppXM14Path = new System.Windows.Forms.Label();
            this.btnCreateFiles = new System.Windows.Forms.Button();
            this.lblSeparator = new System.Windows.Forms.Label();
            this.stBar = new System.Windows.Forms.StatusStrip();
            this.stBarLabel = new System.Windows.Forms.ToolStripStatusLabel();
            this.stLabel = new System.Windows.Forms.ToolStripStatusLabel();
            this.stBar.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblAppXM07Path
            // 
            this.lblAppXM07Path.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblAppXM07Path.Location = new System.Drawing.Point(12, 25);
            this.lblAppXM07Path.Name = "lblAppXM07Path";
            this.lblAppXM07Path.Size = new System.Drawing.Size(501, 24);
            this.lblAppXM07Path.TabIndex = 0;
            this.lblAppXM07Path.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnBrowseXM07
            // 
            this.btnBrowseXM07.Location = new System.Drawing.Point(519, 25);
            this.btnBrowseXM07.Name = "btnBrowseXM07";
            this.btnBrowseXM07.Size = new System.Drawing.Size(44, 24);
            this.btnBrowseXM07.TabIndex = 0;
            this.btnBrowseXM07.Text = "...";
            this.btnBrowseXM07.UseVisualStyleBackColor = true;
            // 
            // lblXM07
            // 
            this.lblXM07.AutoSize = true;
            this.lblXM07.ForeColor = System.Drawing.Color.Blue;
            this.lblXM07.Location = new System.Drawing.Point(12, 10);
            this.lblXM07.Name = "lblXM07";
            this.lblXM07.Size = new System.Drawing.Size(159, 13);
            this.lblXM07.TabIndex = 2;
            this.lblXM07.Text = "Meta application for XM07:";
            // 
            // lblXM14
            // 
            this.lblXM14.AutoSize = true;
            this.lblXM14.ForeColor = System.Drawing.Color.Blue;
            this.lblXM14.Location = new System.Drawing.Point(12, 53);
            this.lblXM14.Name = "lblXM14";
            this.lblXM14.Size = new System.Drawing.Size(159, 13);
            this.lblXM14.TabIndex = 5;
            this.lblXM14.Text = "Meta application for XM14:";
            // 
            // btnBrowseXM14
            // 
            this.btnBrowseXM14.Location = new System.Drawing.Point(519, 68);
            this.btnBrowseXM14.Name = "btnBrowseXM14";
            this.btnBrowseXM14.Size = new System.Drawing.Size(44, 24);
            this.btnBrowseXM14.TabIndex = 1;
            this.btnBrowseXM14.Text = "...";
            this.btnBrowseXM14.UseVisualStyleBackColor = true;
            // 
            // lblAppXM14Path
            // 
            this.lblAppXM14Path.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblAppXM14Path.Location = new System.Drawing.Point(12, 68);
            this.lblAppXM14Path.Name = "lblAppXM14Path";
            this.lblAppXM14Path.Size = new System.Drawing.Size(501, 24);
            this.lblAppXM14Path.TabIndex = 3;
            this.lblAppXM14Path.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnCreateFiles
            // 
            this.btnCreateFiles.Location = new System.Drawing.Point(445, 116);
            this.btnCreateFiles.Name = "btnCreateFiles";
            this.btnCreateFiles.Size = new System.Drawing.Size(118, 23);
            this.btnCreateFiles.TabIndex = 2;
            this.btnCreateFiles.Text = "Create files...";
            this.btnCreateFiles.UseVisualStyleBackColor = true;
            // 
            // lblSeparator
            // 
            this.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblSeparator.Location = new System.Drawing.Point(12, 107);
            this.lblSeparator.Name = "lblSeparator";
            this.lblSeparator.Size = new System.Drawing.Size(551, 2);
            this.lblSeparator.TabIndex = 7;
            // 
            // stBar
            // 
            this.stBar.AutoSize = false;
            this.stBar.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.stBar.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.stBarLabel,
            this.stLabel});
            this.stBar.Location = new System.Drawing.Point(0, 146);
            this.stBar.Name = "stBar";
            this.stBar.Size = new System.Drawing.Size(567, 22);
            this.stBar.SizingGrip = false;
            this.stBar.TabIndex = 8;
            // 
            // stBarLabel
            // 
            this.stBarLabel.Name = "stBarLabel";
            this.stBarLabel.Size = new System.Drawing.Size(0, 17);
            // 
            // stLabel
            // 
            this.stLabel.AutoSize = false;
            this.stLabel.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.stLabel.Name = "stLabel";
            this.stLabel.Size = new System.Drawing.Size(521, 17);
            this.stLabel.Spring = true;
            this.stLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(567, 168);
            this.Controls.Add(this.stBar);
            this.Controls.Add(this.lblSeparator);
            this.Controls.Add(this.btnCreateFiles);
            this.Controls.Add(this.lblXM14);
            this.Controls.Add(this.btnBrowseXM14);
            this.Controls.Add(this.lblAppXM14Path);
            this.Controls.Add(this.lblXM07);
            this.Controls.Add(this.btnBrowseXM07);
            this.Controls.Add(this.lblAppXM07Path);
            this.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "IOM meta-application files maker";
            this.stBar.ResumeLayout(false);
            this.stBar.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private Label lblAppXM07Path;
        private Button btnBrowseXM07;
        private Label lblXM07;
        private Label lblXM14;
        private Button btnBrowseXM14;
        private Label lblAppXM14Path;
        private Button btnCreateFiles;
        private Label lblSeparator;
        private StatusStrip stBar;
        private ToolStripStatusLabel stBarLabel;
        private ToolStripStatusLabel stLabel;

        private string _xm07Path = string.Empty;
        private string _xm14Path = string.Empty;
        private string _destinationFolder = string.Empty;
    }
}
