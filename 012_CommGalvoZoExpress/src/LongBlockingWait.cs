/*
 * Owned wait window with an activity list and a message line. Callers append list lines or rewrite
 * the last one as work proceeds, and ESC raises Abort for whoever subscribed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CommGalvoZoExpress
{
	/// <summary>
	/// Shown while a long operation runs: the list of its activities and, when it can be aborted,
	/// ESC raises Abort.
	/// </summary>
	public class LongBlockingWait : Form
	{
		private ListBox lstActivities;
		private Label lblMessage;

		public event EventHandler Abort;

		public LongBlockingWait(Form owner)
		{
			InitializeComponent();
			this.Owner = owner;
		}

		public string message
		{
			get { return lblMessage.Text; }
			set { lblMessage.Text = value; }
		}

		public void ClearAllMessages()
		{
			lstActivities.Items.Clear();
		}

		public void addActivityDescription(string description)
		{
			lstActivities.Items.Add(description);
			// Scrolls so the newest line stays visible.
			lstActivities.TopIndex = lstActivities.Items.Count - 1;
		}

		public void changeLastLineDescription(string description)
		{
			// On an empty list, the text becomes the first line instead of overwriting one.
			if (lstActivities.Items.Count == 0)
				addActivityDescription(description);
			else
				lstActivities.Items[lstActivities.Items.Count - 1] = description;
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			// KeyPreview lets the form see ESC even when the list has focus. With no subscriber,
			// ESC does nothing.
			if (e.KeyCode == Keys.Escape && Abort != null)
				Abort(this, EventArgs.Empty);
		}

		private void InitializeComponent()
		{
			this.lstActivities = new ListBox();
			this.lblMessage = new Label();
			this.SuspendLayout();
			this.lstActivities.Location = new Point(8, 8);
			this.lstActivities.Size = new Size(384, 160);
			this.lblMessage.Location = new Point(8, 174);
			this.lblMessage.Size = new Size(384, 20);
			this.ClientSize = new Size(400, 200);
			this.Controls.Add(this.lstActivities);
			this.Controls.Add(this.lblMessage);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.ControlBox = false;
			this.KeyPreview = true;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Please wait";
			this.Name = "LongBlockingWait";
			this.ResumeLayout(false);
		}
	}
}
