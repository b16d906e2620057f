/*
 * Start-up window with a fixed title and a progress line. Setting ProgressMessage repaints the
 * label at once, so new text shows even while the calling thread stays busy.
 */
using System.Drawing;
using System.Windows.Forms;

namespace CommGalvoZoExpress
{
	/// <summary>
	/// Start-up window: shows what the engine is loading.
	/// </summary>
	public class CommGalvoZoSplash : Form
	{
		private Label lblTitle;
		private Label lblProgress;

		public CommGalvoZoSplash()
		{
			InitializeComponent();
		}

		public string ProgressMessage
		{
			get { return lblProgress.Text; }
			set
			{
				lblProgress.Text = value;
				lblProgress.Refresh();
			}
		}

		private void InitializeComponent()
		{
			this.lblTitle = new Label();
			this.lblProgress = new Label();
			this.SuspendLayout();
			this.lblTitle.Font = new Font(FontFamily.GenericSansSerif, 16F, FontStyle.Bold);
			this.lblTitle.Location = new Point(12, 20);
			this.lblTitle.Size = new Size(376, 40);
			this.lblTitle.Text = "MD20 LON Loader";
			this.lblTitle.TextAlign = ContentAlignment.MiddleCenter;
			this.lblProgress.Location = new Point(12, 110);
			this.lblProgress.Size = new Size(376, 20);
			this.ClientSize = new Size(400, 140);
			this.Controls.Add(this.lblTitle);
			this.Controls.Add(this.lblProgress);
			this.FormBorderStyle = FormBorderStyle.FixedSingle;
			this.ControlBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Name = "CommGalvoZoSplash";
			this.ResumeLayout(false);
		}
	}
}
