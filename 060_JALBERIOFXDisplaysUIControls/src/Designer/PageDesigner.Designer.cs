namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    partial class PageDesigner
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PageDesigner));
            this.ctxAddMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuAddControl = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAddSystemPoint = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAddText = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.lblLocation = new System.Windows.Forms.Label();
            this.ctxLayout = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuEdit = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDelete = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuCut = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuReplacePoint = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuAlign = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAlignLeft = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAlignRight = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuFit = new System.Windows.Forms.ToolStripMenuItem();
            this.chkGrid = new System.Windows.Forms.CheckBox();
            this.tbScroll = new System.Windows.Forms.TrackBar();
            this.btnBrowse = new System.Windows.Forms.Button();
            this.lblSource = new System.Windows.Forms.Label();
            this.lblPointSource = new System.Windows.Forms.Label();
            this.ctxAddMenu.SuspendLayout();
            this.ctxLayout.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tbScroll)).BeginInit();
            this.SuspendLayout();
            // 
            // ctxAddMenu
            // 
            this.ctxAddMenu.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ctxAddMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuAddControl,
            this.mnuAddSystemPoint,
            this.mnuAddText,
            this.toolStripSeparator3,
            this.mnuPaste});
            this.ctxAddMenu.Name = "ctxAddMenu";
            this.ctxAddMenu.Size = new System.Drawing.Size(174, 98);
            this.ctxAddMenu.Opening += new System.ComponentModel.CancelEventHandler(this.ctxAddMenu_Opening);
            // 
            // mnuAddControl
            // 
            this.mnuAddControl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mnuAddControl.Name = "mnuAddControl";
            this.mnuAddControl.Size = new System.Drawing.Size(173, 22);
            this.mnuAddControl.Text = "Application Points ...";
            this.mnuAddControl.Click += new System.EventHandler(this.mnuAddControl_Click);
            // 
            // mnuAddSystemPoint
            // 
            this.mnuAddSystemPoint.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mnuAddSystemPoint.Name = "mnuAddSystemPoint";
            this.mnuAddSystemPoint.Size = new System.Drawing.Size(173, 22);
            this.mnuAddSystemPoint.Text = "System Point";
            // 
            // mnuAddText
            // 
            this.mnuAddText.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mnuAddText.Name = "mnuAddText";
            this.mnuAddText.Size = new System.Drawing.Size(173, 22);
            this.mnuAddText.Text = "Text";
            this.mnuAddText.Click += new System.EventHandler(this.mnuAddText_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(170, 6);
            // 
            // mnuPaste
            // 
            this.mnuPaste.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mnuPaste.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.paste;
            this.mnuPaste.Name = "mnuPaste";
            this.mnuPaste.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V)));
            this.mnuPaste.Size = new System.Drawing.Size(173, 22);
            this.mnuPaste.Text = "Paste";
            this.mnuPaste.Click += new System.EventHandler(this.HandleCopyPaste);
            // 
            // lblLocation
            // 
            this.lblLocation.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.lblLocation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblLocation.Location = new System.Drawing.Point(514, 392);
            this.lblLocation.Name = "lblLocation";
            this.lblLocation.Size = new System.Drawing.Size(81, 16);
            this.lblLocation.TabIndex = 3;
            this.lblLocation.Text = "X: 240 Y: 240";
            this.lblLocation.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // ctxLayout
            // 
            this.ctxLayout.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ctxLayout.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuEdit,
            this.mnuDelete,
            this.toolStripSeparator1,
            this.mnuCut,
            this.mnuCopy,
            this.mnuReplacePoint,
            this.toolStripSeparator2,
            this.mnuAlign,
            this.mnuFit});
            this.ctxLayout.Name = "ctxLayout";
            this.ctxLayout.Size = new System.Drawing.Size(139, 170);
            this.ctxLayout.Opening += new System.ComponentModel.CancelEventHandler(this.ctxLayout_Opening);
            // 
            // mnuEdit
            // 
            this.mnuEdit.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mnuEdit.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.edit;
            this.mnuEdit.Name = "mnuEdit";
            this.mnuEdit.Size = new System.Drawing.Size(138, 22);
            this.mnuEdit.Text = "Edit";
            this.mnuEdit.Click += new System.EventHandler(this.HandleLayoutMenu);
            // 
            // mnuDelete
            // 
            this.mnuDelete.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mnuDelete.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.del;
            this.mnuDelete.Name = "mnuDelete";
            this.mnuDelete.ShortcutKeys = System.Windows.Forms.Keys.Delete;
            this.mnuDelete.Size = new System.Drawing.Size(138, 22);
            this.mnuDelete.Text = "Delete";
            this.mnuDelete.Click += new System.EventHandler(this.HandleLayoutMenu);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(135, 6);
            // 
            // mnuCut
            // 
            this.mnuCut.Enabled = false;
            this.mnuCut.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mnuCut.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.cut;
            this.mnuCut.Name = "mnuCut";
            this.mnuCut.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.X)));
            this.mnuCut.Size = new System.Drawing.Size(138, 22);
            this.mnuCut.Text = "Cut";
            this.mnuCut.Click += new System.EventHandler(this.HandleCopyPaste);
            // 
            // mnuCopy
            // 
            this.mnuCopy.Enabled = false;
            this.mnuCopy.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mnuCopy.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.copy;
            this.mnuCopy.Name = "mnuCopy";
            this.mnuCopy.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C)));
            this.mnuCopy.Size = new System.Drawing.Size(138, 22);
            this.mnuCopy.Text = "Copy";
            this.mnuCopy.Click += new System.EventHandler(this.HandleCopyPaste);
            // 
            // mnuReplacePoint
            // 
            this.mnuReplacePoint.Image = ((System.Drawing.Image)(resources.GetObject("mnuReplacePoint.Image")));
            this.mnuReplacePoint.Name = "mnuReplacePoint";
            this.mnuReplacePoint.Size = new System.Drawing.Size(138, 22);
            this.mnuReplacePoint.Text = "Replace";
            this.mnuReplacePoint.Click += new System.EventHandler(this.mnuReplacePoint_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(135, 6);
            // 
            // mnuAlign
            // 
            this.mnuAlign.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuAlignLeft,
            this.mnuAlignRight});
            this.mnuAlign.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.Align;
            this.mnuAlign.Name = "mnuAlign";
            this.mnuAlign.Size = new System.Drawing.Size(138, 22);
            this.mnuAlign.Text = "Align";
            // 
            // mnuAlignLeft
            // 
            this.mnuAlignLeft.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.Align2;
            this.mnuAlignLeft.Name = "mnuAlignLeft";
            this.mnuAlignLeft.Size = new System.Drawing.Size(99, 22);
            this.mnuAlignLeft.Text = "Left";
            this.mnuAlignLeft.Click += new System.EventHandler(this.HandleLayoutMenu);
            // 
            // mnuAlignRight
            // 
            this.mnuAlignRight.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.Align;
            this.mnuAlignRight.Name = "mnuAlignRight";
            this.mnuAlignRight.Size = new System.Drawing.Size(99, 22);
            this.mnuAlignRight.Text = "Right";
            this.mnuAlignRight.Click += new System.EventHandler(this.HandleLayoutMenu);
            // 
            // mnuFit
            // 
            this.mnuFit.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mnuFit.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.Fit;
            this.mnuFit.Name = "mnuFit";
            this.mnuFit.Size = new System.Drawing.Size(138, 22);
            this.mnuFit.Text = "Fit";
            this.mnuFit.Click += new System.EventHandler(this.HandleLayoutMenu);
            // 
            // chkGrid
            // 
            this.chkGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.chkGrid.AutoSize = true;
            this.chkGrid.Checked = true;
            this.chkGrid.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkGrid.Location = new System.Drawing.Point(514, 372);
            this.chkGrid.Name = "chkGrid";
            this.chkGrid.Size = new System.Drawing.Size(73, 17);
            this.chkGrid.TabIndex = 4;
            this.chkGrid.Text = "&Show grid";
            this.chkGrid.UseVisualStyleBackColor = true;
            this.chkGrid.Click += new System.EventHandler(this.chkGrid_Click);
            // 
            // tbScroll
            // 
            this.tbScroll.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbScroll.BackColor = System.Drawing.Color.WhiteSmoke;
            this.tbScroll.Location = new System.Drawing.Point(533, 8);
            this.tbScroll.Name = "tbScroll";
            this.tbScroll.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.tbScroll.Size = new System.Drawing.Size(45, 358);
            this.tbScroll.TabIndex = 5;
            this.tbScroll.TickStyle = System.Windows.Forms.TickStyle.Both;
            this.tbScroll.Visible = false;
            this.tbScroll.ValueChanged += new System.EventHandler(this.tbScroll_ValueChanged);
            // 
            // btnBrowse
            // 
            this.btnBrowse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnBrowse.Location = new System.Drawing.Point(445, 387);
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.Size = new System.Drawing.Size(57, 23);
            this.btnBrowse.TabIndex = 21;
            this.btnBrowse.Text = "...";
            this.btnBrowse.UseVisualStyleBackColor = true;
            this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
            // 
            // lblSource
            // 
            this.lblSource.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblSource.BackColor = System.Drawing.SystemColors.Window;
            this.lblSource.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblSource.Location = new System.Drawing.Point(8, 387);
            this.lblSource.Name = "lblSource";
            this.lblSource.Size = new System.Drawing.Size(431, 21);
            this.lblSource.TabIndex = 20;
            // 
            // lblPointSource
            // 
            this.lblPointSource.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblPointSource.AutoSize = true;
            this.lblPointSource.Location = new System.Drawing.Point(8, 370);
            this.lblPointSource.Name = "lblPointSource";
            this.lblPointSource.Size = new System.Drawing.Size(67, 13);
            this.lblPointSource.TabIndex = 22;
            this.lblPointSource.Text = "Point Source";
            // 
            // PageDesigner
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this.lblPointSource);
            this.Controls.Add(this.btnBrowse);
            this.Controls.Add(this.lblSource);
            this.Controls.Add(this.tbScroll);
            this.Controls.Add(this.chkGrid);
            this.Controls.Add(this.lblLocation);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "PageDesigner";
            this.Padding = new System.Windows.Forms.Padding(5);
            this.Size = new System.Drawing.Size(603, 422);
            this.ctxAddMenu.ResumeLayout(false);
            this.ctxLayout.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tbScroll)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.ContextMenuStrip ctxAddMenu;
        private System.Windows.Forms.ToolStripMenuItem mnuAddControl;
        private System.Windows.Forms.ToolStripMenuItem mnuAddText;
        private System.Windows.Forms.Label lblLocation;
        private System.Windows.Forms.ContextMenuStrip ctxLayout;
        private System.Windows.Forms.ToolStripMenuItem mnuAlign;
        private System.Windows.Forms.ToolStripMenuItem mnuAlignLeft;
        private System.Windows.Forms.ToolStripMenuItem mnuAlignRight;
        private System.Windows.Forms.ToolStripMenuItem mnuFit;
        private System.Windows.Forms.ToolStripMenuItem mnuEdit;
        private System.Windows.Forms.ToolStripMenuItem mnuDelete;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.CheckBox chkGrid;
        private System.Windows.Forms.TrackBar tbScroll;
        private System.Windows.Forms.ToolStripMenuItem mnuCut;
        private System.Windows.Forms.ToolStripMenuItem mnuCopy;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem mnuPaste;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripMenuItem mnuReplacePoint;
        private System.Windows.Forms.Button btnBrowse;
        private System.Windows.Forms.Label lblSource;
        private System.Windows.Forms.ToolStripMenuItem mnuAddSystemPoint;
        private System.Windows.Forms.Label lblPointSource;
    }
}
