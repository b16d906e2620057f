/*
 * Hosts one step-style ChartFX chart anchored to all four edges of the control, exposes it
 * read-only, and counts panes shown at full proportion. The constructor sets the ChartFX license
 * string before InitializeComponent creates the chart.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using SoftwareFX.ChartFX;
using JALBERIO.Common.Utilities;
using JALBERIO.Loggers;

namespace GraphicViewer
{
	/// <summary>
	/// Summary description for UCLogviewer.
	/// </summary>
	public class UCLogviewer : System.Windows.Forms.UserControl
	{
		private SoftwareFX.ChartFX.Chart moChart;
        private int moVisibleTracks;

        //accessors
        public Chart Chart
        {
            get { return moChart; }
        }

        public int VisibleTracks
        {
            get
            {
                // The field is reset on every read, so the count always reflects the current
                // panes. A pane counts only when its Proportion is exactly 1; for example,
                // proportions 1, 0.5 and 1 give 2.
                moVisibleTracks = 0;
                foreach (Pane oPane in Chart.Panes)
                    moVisibleTracks += oPane.Proportion == 1 ? 1 : 0;
                return moVisibleTracks;
            }
        }

		private System.ComponentModel.Container components = null;

		#region constructor & initialization
		public UCLogviewer()
		{
			string sLicenseString = "YOUR_CHARTFX_LICENSE_KEY";
			SoftwareFX.ChartFX.ChartWinForms.SetLicenseString (sLicenseString);

			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// The component container is released only on explicit disposal, but base.Dispose runs
			// in both cases.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.moChart = new SoftwareFX.ChartFX.Chart();
			this.SuspendLayout();
			// 
			// moChart
			// 
			this.moChart.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.moChart.Gallery = SoftwareFX.ChartFX.Gallery.Step;
			this.moChart.LineWidth = 3;
			this.moChart.Location = new System.Drawing.Point(0, 0);
			this.moChart.MarkerShape = SoftwareFX.ChartFX.MarkerShape.None;
			this.moChart.Name = "moChart";
			this.moChart.NValues = 10;
			this.moChart.Size = new System.Drawing.Size(568, 264);
			this.moChart.TabIndex = 0;
			this.moChart.ToolBar = true;
			// 
			// UCLogviewer
			// 
			this.AutoScroll = true;
			this.Controls.Add(this.moChart);
			this.Name = "UCLogviewer";
			this.Size = new System.Drawing.Size(568, 264);
			this.ResumeLayout(false);

		}
		#endregion

		#endregion
	}
}
