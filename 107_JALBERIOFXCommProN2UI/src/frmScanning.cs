using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Wait dialog of a range scan: MainUI moves the bar from the scan's progress events and
    /// closes the dialog when the scan ends.
    /// </summary>
    public partial class frmScanning : Form
    {
        public frmScanning(string FormTitle)
        {
            InitializeComponent();
            this.Text = FormTitle;
        }

        public void SetProgressBarValue(int value)
        {
            if (value < this.progressBar.Minimum)
                value = this.progressBar.Minimum;
            if (value > this.progressBar.Maximum)
                value = this.progressBar.Maximum;
            this.progressBar.Value = value;
        }
    }
}
