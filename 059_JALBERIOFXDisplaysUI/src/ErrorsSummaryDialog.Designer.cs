namespace JALBERIO.FX.Displays.UI
{
    partial class ErrorsSummaryDialog
    {
        private void InitializeComponent()
        {
            this.lblMessage = new System.Windows.Forms.Label();
            this.lstSections = new System.Windows.Forms.ListBox();
            this.btnOk = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lblMessage.Location = new System.Drawing.Point(8, 8);
            this.lblMessage.Size = new System.Drawing.Size(260, 16);
            this.lblMessage.Text = "These sections have errors:";
            this.lstSections.Location = new System.Drawing.Point(8, 28);
            this.lstSections.Size = new System.Drawing.Size(260, 120);
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(193, 156);
            this.btnOk.Text = "&OK";
            this.AcceptButton = this.btnOk;
            this.ClientSize = new System.Drawing.Size(276, 188);
            this.Controls.Add(this.lblMessage);
            this.Controls.Add(this.lstSections);
            this.Controls.Add(this.btnOk);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "ErrorsSummaryDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Errors";
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label lblMessage;
        private System.Windows.Forms.ListBox lstSections;
        private System.Windows.Forms.Button btnOk;
    }
}
