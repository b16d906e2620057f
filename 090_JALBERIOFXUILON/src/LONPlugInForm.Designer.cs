namespace JALBERIO.FX.UI.LON
{
    partial class LONPlugInForm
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
            this.menuMain = new System.Windows.Forms.MenuStrip();
            this.fileMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exitMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.btnConfirm = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnApply = new System.Windows.Forms.Button();
            this.tabControl = new System.Windows.Forms.TabControl();
            this.tabPagePoints = new JALBERIO.FX.UI.LON.TabPagePoints(_profile.Type);
            this.tabPageFunctionalBlocks = new JALBERIO.FX.UI.LON.TabPageFunctionalBlocks();
            this.tabPageProgramID = new JALBERIO.FX.UI.LON.TabPageProgramID();
            this.tabPageNetworkTuning = new JALBERIO.FX.UI.LON.TabPageNetworkTuning();
            this.showDocumentationMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.generateXIFFileMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.separatorMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
            this.separatorMenuItem2 = new System.Windows.Forms.ToolStripSeparator();
            this.menuMain.SuspendLayout();
            this.tabControl.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuMain
            // 
            this.menuMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileMenuItem});
            this.menuMain.Location = new System.Drawing.Point(0, 0);
            this.menuMain.Name = "menuMain";
            this.menuMain.Size = new System.Drawing.Size(792, 24);
            this.menuMain.TabIndex = 4;
            this.menuMain.Text = "menuMain";
            // 
            // fileMenuItem
            // 
            this.fileMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.generateXIFFileMenuItem,
            this.separatorMenuItem1,
            this.showDocumentationMenuItem,
            this.separatorMenuItem2,
            this.exitMenuItem});
            this.fileMenuItem.Name = "fileMenuItem";
            this.fileMenuItem.Size = new System.Drawing.Size(35, 20);
            this.fileMenuItem.Text = "&File";
            // 
            // exitMenuItem
            // 
            this.exitMenuItem.Name = "exitMenuItem";
            this.exitMenuItem.Size = new System.Drawing.Size(168, 22);
            this.exitMenuItem.Text = "E&xit";
            this.exitMenuItem.Click += new System.EventHandler(this.ExitMenuItem_Click);
            // 
            // btnConfirm
            // 
            this.btnConfirm.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnConfirm.Location = new System.Drawing.Point(555, 430);
            this.btnConfirm.Name = "btnConfirm";
            this.btnConfirm.Size = new System.Drawing.Size(75, 23);
            this.btnConfirm.TabIndex = 1;
            this.btnConfirm.Text = "Ok";
            this.btnConfirm.UseVisualStyleBackColor = true;
            this.btnConfirm.Click += new System.EventHandler(this.btnConfirm_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Location = new System.Drawing.Point(635, 430);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnApply
            // 
            this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnApply.Location = new System.Drawing.Point(715, 430);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(75, 23);
            this.btnApply.TabIndex = 3;
            this.btnApply.Text = "Apply";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // tabControl
            // 
            this.tabControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl.Controls.Add(this.tabPagePoints);
            this.tabControl.Controls.Add(this.tabPageFunctionalBlocks);
            this.tabControl.Controls.Add(this.tabPageProgramID);
            this.tabControl.Controls.Add(this.tabPageNetworkTuning);
            this.tabControl.Location = new System.Drawing.Point(5, 29);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new System.Drawing.Size(785, 395);
            this.tabControl.TabIndex = 0;
            // 
            // tabPagePoints
            // 
            this.tabPagePoints.Location = new System.Drawing.Point(4, 22);
            this.tabPagePoints.Name = "tabPagePoints";
            this.tabPagePoints.Padding = new System.Windows.Forms.Padding(2);
            this.tabPagePoints.Profile = null;
            this.tabPagePoints.Size = new System.Drawing.Size(777, 369);
            this.tabPagePoints.TabIndex = 0;
            this.tabPagePoints.Text = "Points";
            // 
            // tabPageFunctionalBlocks
            // 
            this.tabPageFunctionalBlocks.Location = new System.Drawing.Point(4, 22);
            this.tabPageFunctionalBlocks.Name = "tabPageFunctionalBlocks";
            this.tabPageFunctionalBlocks.Padding = new System.Windows.Forms.Padding(2);
            this.tabPageFunctionalBlocks.Profile = null;
            this.tabPageFunctionalBlocks.Size = new System.Drawing.Size(777, 369);
            this.tabPageFunctionalBlocks.TabIndex = 1;
            this.tabPageFunctionalBlocks.Text = "Functional Blocks";
            // 
            // tabPageProgramID
            // 
            this.tabPageProgramID.Location = new System.Drawing.Point(4, 22);
            this.tabPageProgramID.Name = "tabPageProgramID";
            this.tabPageProgramID.Padding = new System.Windows.Forms.Padding(2);
            this.tabPageProgramID.Profile = null;
            this.tabPageProgramID.Size = new System.Drawing.Size(777, 369);
            this.tabPageProgramID.TabIndex = 2;
            this.tabPageProgramID.Text = "Program ID";
            // 
            // tabPageNetworkTuning
            // 
            this.tabPageNetworkTuning.Location = new System.Drawing.Point(4, 22);
            this.tabPageNetworkTuning.Name = "tabPageNetworkTuning";
            this.tabPageNetworkTuning.Padding = new System.Windows.Forms.Padding(2);
            this.tabPageNetworkTuning.Profile = null;
            this.tabPageNetworkTuning.Size = new System.Drawing.Size(777, 369);
            this.tabPageNetworkTuning.TabIndex = 3;
            this.tabPageNetworkTuning.Text = "Network tuning info";
            // 
            // generateXIFFileMenuItem
            // 
            this.generateXIFFileMenuItem.Name = "generateXIFFileMenuItem";
            this.generateXIFFileMenuItem.Size = new System.Drawing.Size(168, 22);
            this.generateXIFFileMenuItem.Text = "Generate Resource Files";
            this.generateXIFFileMenuItem.Click += new System.EventHandler(this.generateXIFFileMenuItem_Click);
            // 
            // showDocumentationMenuItem
            // 
            this.showDocumentationMenuItem.Name = "showDocumentationMenuItem";
            this.showDocumentationMenuItem.Size = new System.Drawing.Size(168, 22);
            this.showDocumentationMenuItem.Text = "Generate Documentation";
            this.showDocumentationMenuItem.Click += new System.EventHandler(this.showDocumentationMenuItem_Click);
            // 
            // separatorMenuItem1
            // 
            this.separatorMenuItem1.Name = "separatorMenuItem1";
            this.separatorMenuItem1.Size = new System.Drawing.Size(165, 6);
            // 
            // separatorMenuItem2
            // 
            this.separatorMenuItem2.Name = "separatorMenuItem2";
            this.separatorMenuItem2.Size = new System.Drawing.Size(165, 6);
            // 
            // LONPlugInForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(792, 473);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.menuMain);
            this.Controls.Add(this.btnConfirm);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnApply);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(800, 500);
            this.Name = "LONPlugInForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "LON plug-in";
            this.menuMain.ResumeLayout(false);
            this.menuMain.PerformLayout();
            this.tabControl.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.MenuStrip menuMain;
        private System.Windows.Forms.ToolStripMenuItem fileMenuItem;
        private System.Windows.Forms.ToolStripMenuItem generateXIFFileMenuItem;
        private System.Windows.Forms.ToolStripMenuItem showDocumentationMenuItem;
        private System.Windows.Forms.ToolStripSeparator separatorMenuItem1;
        private System.Windows.Forms.ToolStripSeparator separatorMenuItem2;
        private System.Windows.Forms.ToolStripMenuItem exitMenuItem;
        private System.Windows.Forms.Button btnConfirm;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnApply;
        private System.Windows.Forms.TabControl tabControl;
        private TabPagePoints tabPagePoints;
        private TabPageFunctionalBlocks tabPageFunctionalBlocks;
        private TabPageProgramID tabPageProgramID;
        private TabPageNetworkTuning tabPageNetworkTuning;
    }
}
