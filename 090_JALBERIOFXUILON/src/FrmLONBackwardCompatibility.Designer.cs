namespace JALBERIO.FX.UI.LON
{
    partial class FrmLONBackwardCompatibility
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
            this.grdNetworkItems = new System.Windows.Forms.DataGridView();
            this.btnConvertToFastMap = new System.Windows.Forms.Button();
            this.btnConfirm = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.grdNetworkItems)).BeginInit();
            this.SuspendLayout();
            // 
            // grdNetworkItems
            // 
            this.grdNetworkItems.AllowUserToAddRows = false;
            this.grdNetworkItems.AllowUserToDeleteRows = false;
            this.grdNetworkItems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grdNetworkItems.Location = new System.Drawing.Point(12, 12);
            this.grdNetworkItems.Name = "grdNetworkItems";
            this.grdNetworkItems.ReadOnly = true;
            this.grdNetworkItems.Size = new System.Drawing.Size(760, 500);
            this.grdNetworkItems.TabIndex = 0;
            foreach (string strHeader in System.Enum.GetNames(typeof(EnumBackwardCompColType)))
                this.grdNetworkItems.Columns.Add("col" + strHeader, strHeader);
            this.grdNetworkItems.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.grdNetworkItems_ColumnHeaderMouseClick);
            // 
            // btnConvertToFastMap
            // 
            this.btnConvertToFastMap.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnConvertToFastMap.Location = new System.Drawing.Point(12, 524);
            this.btnConvertToFastMap.Name = "btnConvertToFastMap";
            this.btnConvertToFastMap.Size = new System.Drawing.Size(140, 25);
            this.btnConvertToFastMap.TabIndex = 1;
            this.btnConvertToFastMap.Text = "Convert to Fast Map";
            this.btnConvertToFastMap.Click += new System.EventHandler(this.btnConvertToFastMap_Click);
            // 
            // btnConfirm
            // 
            this.btnConfirm.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnConfirm.Location = new System.Drawing.Point(697, 524);
            this.btnConfirm.Name = "btnConfirm";
            this.btnConfirm.Size = new System.Drawing.Size(75, 25);
            this.btnConfirm.TabIndex = 2;
            this.btnConfirm.Text = "OK";
            this.btnConfirm.Click += new System.EventHandler(this.btnConfirm_Click);
            // 
            // FrmLONBackwardCompatibility
            // 
            this.AcceptButton = this.btnConfirm;
            this.ClientSize = new System.Drawing.Size(784, 561);
            this.Controls.Add(this.grdNetworkItems);
            this.Controls.Add(this.btnConvertToFastMap);
            this.Controls.Add(this.btnConfirm);
            this.Name = "FrmLONBackwardCompatibility";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            ((System.ComponentModel.ISupportInitialize)(this.grdNetworkItems)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.DataGridView grdNetworkItems;
        private System.Windows.Forms.Button btnConvertToFastMap;
        private System.Windows.Forms.Button btnConfirm;
    }
}
