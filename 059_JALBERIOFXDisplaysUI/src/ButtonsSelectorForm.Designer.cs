namespace JALBERIO.FX.Displays.UI
{
    partial class ButtonsSelectorForm
    {
        private void InitializeComponent()
        {
            this.buttonsSelector = new JALBERIO.FX.Displays.UI.Controls.ButtonsSelector();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.buttonsSelector.Location = new System.Drawing.Point(8, 8);
            this.buttonsSelector.Size = new System.Drawing.Size(260, 200);
            this.buttonsSelector.ButtonSelectionChanged += new System.EventHandler(this.buttonsSelector_ButtonSelectionChanged);
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(112, 216);
            this.btnOk.Text = "&OK";
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(193, 216);
            this.btnCancel.Text = "&Cancel";
            this.AcceptButton = this.btnOk;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(276, 248);
            this.Controls.Add(this.buttonsSelector);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ButtonsSelectorForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Select buttons";
            this.ResumeLayout(false);
        }

        private JALBERIO.FX.Displays.UI.Controls.ButtonsSelector buttonsSelector;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;
    }
}
