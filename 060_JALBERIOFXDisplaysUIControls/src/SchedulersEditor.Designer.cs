namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class SchedulersEditor
    {
        private void InitializeComponent()
        {
            this.lstSchedulers = new System.Windows.Forms.ListBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.cboEditLevel = new JALBERIO.FX.Displays.UI.Controls.AccountLevelsComboBox();
            this.cboViewLevel = new JALBERIO.FX.Displays.UI.Controls.AccountLevelsComboBox();
            this.SuspendLayout();
            this.lstSchedulers.Location = new System.Drawing.Point(3, 3);
            this.lstSchedulers.Size = new System.Drawing.Size(250, 160);
            this.lstSchedulers.SelectedIndexChanged += new System.EventHandler(this.lstSchedulers_SelectedIndexChanged);
            this.txtName.Location = new System.Drawing.Point(3, 170);
            this.txtName.Size = new System.Drawing.Size(250, 20);
            this.txtName.Validated += new System.EventHandler(this.txtName_Validated);
            this.cboEditLevel.Location = new System.Drawing.Point(3, 196);
            this.cboEditLevel.Size = new System.Drawing.Size(120, 21);
            this.cboEditLevel.AccountLevelChanged += new System.EventHandler<System.EventArgs>(this.txtName_Validated);
            this.cboViewLevel.Location = new System.Drawing.Point(133, 196);
            this.cboViewLevel.Size = new System.Drawing.Size(120, 21);
            this.cboViewLevel.AccountLevelChanged += new System.EventHandler<System.EventArgs>(this.txtName_Validated);
            this.Controls.Add(this.lstSchedulers);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.cboEditLevel);
            this.Controls.Add(this.cboViewLevel);
            this.Name = "SchedulersEditor";
            this.Size = new System.Drawing.Size(260, 224);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.ListBox lstSchedulers;
        private System.Windows.Forms.TextBox txtName;
        private JALBERIO.FX.Displays.UI.Controls.AccountLevelsComboBox cboEditLevel;
        private JALBERIO.FX.Displays.UI.Controls.AccountLevelsComboBox cboViewLevel;
    }
}
