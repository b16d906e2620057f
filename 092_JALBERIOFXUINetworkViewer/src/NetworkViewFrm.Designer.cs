namespace JALBERIO.FX.UI.NetworkViewer
{
    partial class NetworkViewFrm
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

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.m_oGrid = new JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid();
            this.m_oContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuAddIom = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuRemove = new System.Windows.Forms.ToolStripMenuItem();
            this.m_oContextMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_oGrid
            // 
            this.m_oGrid.AllowMouseRigthClickToChangeCellSelection = true;
            this.m_oGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_oGrid.Location = new System.Drawing.Point(0, 0);
            this.m_oGrid.Name = "m_oGrid";
            this.m_oGrid.Size = new System.Drawing.Size(292, 266);
            this.m_oGrid.TabIndex = 0;
            // 
            // m_oContextMenu
            // 
            this.m_oContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuAddIom,
            this.mnuRemove});
            this.m_oContextMenu.Name = "m_oContextMenu";
            this.m_oContextMenu.Size = new System.Drawing.Size(153, 48);
            this.m_oContextMenu.Opening += new System.ComponentModel.CancelEventHandler(this.m_oContextMenu_Opening);
            // 
            // mnuAddIom
            // 
            this.mnuAddIom.Name = "mnuAddIom";
            this.mnuAddIom.Size = new System.Drawing.Size(152, 22);
            this.mnuAddIom.Text = "Add IOM";
            // 
            // mnuRemove
            // 
            this.mnuRemove.Name = "mnuRemove";
            this.mnuRemove.Size = new System.Drawing.Size(152, 22);
            this.mnuRemove.Text = "Remove";
            this.mnuRemove.Click += new System.EventHandler(this.mnuRemove_Click);
            // 
            // NetworkViewFrm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(292, 266);
            this.Controls.Add(this.m_oGrid);
            this.Name = "NetworkViewFrm";
            this.ShowInTaskbar = false;
            this.Text = "Network";
            this.m_oContextMenu.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid m_oGrid;
        private System.Windows.Forms.ContextMenuStrip m_oContextMenu;
        private System.Windows.Forms.ToolStripMenuItem mnuAddIom;
        private System.Windows.Forms.ToolStripMenuItem mnuRemove;
    }
}
