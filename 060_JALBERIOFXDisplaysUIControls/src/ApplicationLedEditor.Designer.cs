namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class ApplicationLedEditor
    {
        private void InitializeComponent()
        {
            this.lblLed = new System.Windows.Forms.Label();
            this.lstConditions = new System.Windows.Forms.ListBox();
            this.SuspendLayout();
            this.lblLed.Location = new System.Drawing.Point(3, 3);
            this.lblLed.Size = new System.Drawing.Size(250, 16);
            this.lstConditions.Location = new System.Drawing.Point(3, 24);
            this.lstConditions.Size = new System.Drawing.Size(250, 160);
            this.Controls.Add(this.lblLed);
            this.Controls.Add(this.lstConditions);
            this.Name = "ApplicationLedEditor";
            this.Size = new System.Drawing.Size(260, 190);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label lblLed;
        private System.Windows.Forms.ListBox lstConditions;
    }
}
