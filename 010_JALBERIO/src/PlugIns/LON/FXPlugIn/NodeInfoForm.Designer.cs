namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    partial class NodeInfoForm
    {
        private System.Windows.Forms.Button refreshBt;
        private System.Windows.Forms.ListView nodeInfoLV;
        private System.Windows.Forms.ColumnHeader chItem;
        private System.Windows.Forms.ColumnHeader chValue;
        private System.ComponentModel.IContainer components = null;
        
        #region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
        private void InitializeComponent()
        {
            this.refreshBt = new System.Windows.Forms.Button();
            this.nodeInfoLV = new System.Windows.Forms.ListView();
            this.chItem = new System.Windows.Forms.ColumnHeader();
            this.chValue = new System.Windows.Forms.ColumnHeader();
            this.SuspendLayout();
            // 
            // refreshBt
            // 
            this.refreshBt.Location = new System.Drawing.Point(8, 40);
            this.refreshBt.Name = "refreshBt";
            this.refreshBt.TabIndex = 1;
            this.refreshBt.Text = "Refresh";
            this.refreshBt.Click += new System.EventHandler(this.refreshBt_Click);
            // 
            // nodeInfoLV
            // 
            this.nodeInfoLV.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
                                                                                         this.chItem,
                                                                                         this.chValue});
            this.nodeInfoLV.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.nodeInfoLV.Location = new System.Drawing.Point(96, 8);
            this.nodeInfoLV.Name = "nodeInfoLV";
            this.nodeInfoLV.Size = new System.Drawing.Size(456, 240);
            this.nodeInfoLV.TabIndex = 7;
            this.nodeInfoLV.View = System.Windows.Forms.View.Details;
            // 
            // chItem
            // 
            this.chItem.Text = "Info";
            this.chItem.Width = 165;
            // 
            // chValue
            // 
            this.chValue.Text = "Value";
            this.chValue.Width = 167;
            // 
            // NodeInfoForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(560, 254);
            this.Controls.Add(this.nodeInfoLV);
            this.Controls.Add(this.refreshBt);
            this.Name = "NodeInfoForm";
            this.Text = "Node Info";
            this.ResumeLayout(false);

        }
        #endregion
    }
}
