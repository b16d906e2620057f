namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class PageEditor
    {
        private void InitializeComponent()
        {
            this.lblMenuCaption = new System.Windows.Forms.Label();
            this.lblPageName = new System.Windows.Forms.Label();
            this.txtPageName = new JALBERIO.FX.Displays.UI.Controls.DisplayTextbox();
            this.lblTimeout = new System.Windows.Forms.Label();
            this.cboTimeout = new System.Windows.Forms.ComboBox();
            this.lblEntryState = new System.Windows.Forms.Label();
            this.cboEntryState = new System.Windows.Forms.ComboBox();
            this.pageDesigner = new JALBERIO.FX.Displays.UI.Controls.Designer.PageDesigner();
            this.SuspendLayout();
            // 
            // lblMenuCaption
            // 
            this.lblMenuCaption.Location = new System.Drawing.Point(3, 3);
            this.lblMenuCaption.Size = new System.Drawing.Size(400, 16);
            // 
            // lblPageName
            // 
            this.lblPageName.Location = new System.Drawing.Point(3, 26);
            this.lblPageName.Size = new System.Drawing.Size(70, 16);
            this.lblPageName.Text = "Page &name";
            // 
            // txtPageName
            // 
            this.txtPageName.Location = new System.Drawing.Point(80, 23);
            this.txtPageName.Size = new System.Drawing.Size(180, 20);
            this.txtPageName.TextChanged += new System.EventHandler(this.OnPageStatusChanged);
            // 
            // lblTimeout
            // 
            this.lblTimeout.Location = new System.Drawing.Point(3, 52);
            this.lblTimeout.Size = new System.Drawing.Size(70, 16);
            this.lblTimeout.Text = "&Timeout";
            // 
            // cboTimeout
            // 
            this.cboTimeout.DisplayMember = "Name";
            this.cboTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboTimeout.Location = new System.Drawing.Point(80, 49);
            this.cboTimeout.Size = new System.Drawing.Size(120, 21);
            this.cboTimeout.SelectedIndexChanged += new System.EventHandler(this.OnPageStatusChanged);
            // 
            // lblEntryState
            // 
            this.lblEntryState.Location = new System.Drawing.Point(210, 52);
            this.lblEntryState.Size = new System.Drawing.Size(70, 16);
            this.lblEntryState.Text = "&Entry state";
            // 
            // cboEntryState
            // 
            this.cboEntryState.DisplayMember = "Name";
            this.cboEntryState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEntryState.Location = new System.Drawing.Point(285, 49);
            this.cboEntryState.Size = new System.Drawing.Size(120, 21);
            this.cboEntryState.SelectedIndexChanged += new System.EventHandler(this.OnPageStatusChanged);
            // 
            // pageDesigner
            // 
            this.pageDesigner.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.pageDesigner.Location = new System.Drawing.Point(3, 76);
            this.pageDesigner.Size = new System.Drawing.Size(640, 380);
            // 
            // PageEditor
            // 
            this.Controls.Add(this.lblMenuCaption);
            this.Controls.Add(this.lblPageName);
            this.Controls.Add(this.txtPageName);
            this.Controls.Add(this.lblTimeout);
            this.Controls.Add(this.cboTimeout);
            this.Controls.Add(this.lblEntryState);
            this.Controls.Add(this.cboEntryState);
            this.Controls.Add(this.pageDesigner);
            this.Name = "PageEditor";
            this.Size = new System.Drawing.Size(646, 460);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label lblMenuCaption;
        private System.Windows.Forms.Label lblPageName;
        private JALBERIO.FX.Displays.UI.Controls.DisplayTextbox txtPageName;
        private System.Windows.Forms.Label lblTimeout;
        private System.Windows.Forms.ComboBox cboTimeout;
        private System.Windows.Forms.Label lblEntryState;
        private System.Windows.Forms.ComboBox cboEntryState;
        private JALBERIO.FX.Displays.UI.Controls.Designer.PageDesigner pageDesigner;
    }
}
