namespace JALBERIO.FX.Displays.UI
{
    partial class StatisticsForm
    {
        private void InitializeComponent()
        {
            this.lvStatistics = new System.Windows.Forms.ListView();
            this.btnClose = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lvStatistics.Columns.Add("Category", 100);
            this.lvStatistics.Columns.Add("Name", 150);
            this.lvStatistics.Columns.Add("Value", 70);
            this.lvStatistics.Columns.Add("Max", 70);
            this.lvStatistics.Columns.Add("%", 50);
            this.lvStatistics.Location = new System.Drawing.Point(8, 8);
            this.lvStatistics.Size = new System.Drawing.Size(460, 300);
            this.lvStatistics.View = System.Windows.Forms.View.Details;
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnClose.Location = new System.Drawing.Point(393, 316);
            this.btnClose.Text = "&Close";
            this.AcceptButton = this.btnClose;
            this.ClientSize = new System.Drawing.Size(476, 348);
            this.Controls.Add(this.lvStatistics);
            this.Controls.Add(this.btnClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "StatisticsForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Statistics";
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.ListView lvStatistics;
        private System.Windows.Forms.Button btnClose;
    }
}
