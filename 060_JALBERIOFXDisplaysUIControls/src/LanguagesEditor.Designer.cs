namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class LanguagesEditor
    {
        private void InitializeComponent()
        {
            this.lvLanguages = new System.Windows.Forms.ListView();
            this.SuspendLayout();
            this.lvLanguages.Columns.Add("Language", 80);
            this.lvLanguages.Columns.Add("Description", 160);
            this.lvLanguages.Columns.Add("", 60);
            this.lvLanguages.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvLanguages.View = System.Windows.Forms.View.Details;
            this.Controls.Add(this.lvLanguages);
            this.Name = "LanguagesEditor";
            this.Size = new System.Drawing.Size(320, 200);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.ListView lvLanguages;
    }
}
