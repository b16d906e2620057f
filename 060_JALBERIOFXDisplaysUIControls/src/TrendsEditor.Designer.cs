namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class TrendsEditor
    {
        private void InitializeComponent()
        {
            this.lstTrends = new System.Windows.Forms.ListBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            this.lstTrends.Location = new System.Drawing.Point(3, 3);
            this.lstTrends.Size = new System.Drawing.Size(250, 160);
            this.lstTrends.SelectedIndexChanged += new System.EventHandler(this.lstTrends_SelectedIndexChanged);
            this.txtName.Location = new System.Drawing.Point(3, 170);
            this.txtName.Size = new System.Drawing.Size(250, 20);
            this.txtName.Validated += new System.EventHandler(this.txtName_Validated);
            this.Controls.Add(this.lstTrends);
            this.Controls.Add(this.txtName);
            this.Name = "TrendsEditor";
            this.Size = new System.Drawing.Size(260, 200);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.ListBox lstTrends;
        private System.Windows.Forms.TextBox txtName;
    }
}
