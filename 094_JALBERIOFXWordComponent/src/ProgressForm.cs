/*
 * Shows a fixed tool window, centered on screen and kept off the taskbar, with a progress bar
 * above 0 to 100 percent labels and a wait cursor. Callers construct it, show it, then report
 * progress through SetPercentage.
 */
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace JALBERIO.FX.WordComponent
{
	/// <summary>
	/// Summary description for ProgressForm.
	/// </summary>
	public class ProgressForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ProgressBar progressBar;
		private System.Windows.Forms.Label lbStart;
        private System.Windows.Forms.Label lbEnd;
		private System.Windows.Forms.Label lb25;
        private System.Windows.Forms.Label lb50;
		private System.Windows.Forms.Label lb75;

		protected override void Dispose( bool disposing )
		{
			if ( disposing && (components != null) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		private void InitializeComponent()
		{
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.lbStart = new System.Windows.Forms.Label();
            this.lbEnd = new System.Windows.Forms.Label();
            this.lb25 = new System.Windows.Forms.Label();
            this.lb50 = new System.Windows.Forms.Label();
            this.lb75 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            this.progressBar.Location = new System.Drawing.Point(10, 10);
            this.progressBar.Name = "progressBar";
            this.progressBar.Size = new System.Drawing.Size(300, 20);
            this.progressBar.TabIndex = 0;
            this.progressBar.UseWaitCursor = true;
            this.lbStart.Location = new System.Drawing.Point(1, 35);
            this.lbStart.Name = "lbStart";
            this.lbStart.Size = new System.Drawing.Size(30, 15);
            this.lbStart.TabIndex = 1;
            this.lbStart.Text = "0%";
            this.lbStart.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lbStart.UseWaitCursor = true;
            this.lbEnd.Location = new System.Drawing.Point(285, 35);
            this.lbEnd.Name = "lbEnd";
            this.lbEnd.Size = new System.Drawing.Size(40, 15);
            this.lbEnd.TabIndex = 2;
            this.lbEnd.Text = "100%";
            this.lbEnd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lbEnd.UseWaitCursor = true;
            this.lb25.Location = new System.Drawing.Point(60, 35);
            this.lb25.Name = "lb25";
            this.lb25.Size = new System.Drawing.Size(30, 15);
            this.lb25.TabIndex = 3;
            this.lb25.Text = "25%";
            this.lb25.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lb25.UseWaitCursor = true;
            this.lb50.Location = new System.Drawing.Point(135, 35);
            this.lb50.Name = "lb50";
            this.lb50.Size = new System.Drawing.Size(30, 15);
            this.lb50.TabIndex = 4;
            this.lb50.Text = "50%";
            this.lb50.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lb50.UseWaitCursor = true;
            this.lb75.Location = new System.Drawing.Point(210, 35);
            this.lb75.Name = "lb75";
            this.lb75.Size = new System.Drawing.Size(30, 15);
            this.lb75.TabIndex = 5;
            this.lb75.Text = "75%";
            this.lb75.UseWaitCursor = true;
            this.ClientSize = new System.Drawing.Size(320, 55);
            this.Controls.Add(this.lb75);
            this.Controls.Add(this.lb50);
            this.Controls.Add(this.lb25);
            this.Controls.Add(this.lbEnd);
            this.Controls.Add(this.lbStart);
            this.Controls.Add(this.progressBar);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "ProgressForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.UseWaitCursor = true;
            this.ResumeLayout(false);

        }
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		public ProgressForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            this.Text = "Generating Documentation";
		}
        public void SetPercentage(int percentage)
        {
            // The bar keeps its default 0 to 100 range, so a value outside it makes the setter
            // throw. Refresh repaints at once instead of waiting for the message loop.
            progressBar.Value = percentage;
            progressBar.Refresh();
        }
	}
}
