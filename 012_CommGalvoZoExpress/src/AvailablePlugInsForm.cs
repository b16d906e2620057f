/*
 * Dialog that lists plug-in infos as rows of short description and version. Setting plugIns
 * refills the list, and Close returns OK.
 */
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.PlugIns.LON;

namespace CommGalvoZoExpress
{
	/// <summary>
	/// Lists the plug-ins found (description and version).
	/// </summary>
	public class AvailablePlugInsForm : Form
	{
		private ListView lvPlugIns;
		private ColumnHeader chDescription;
		private ColumnHeader chVersion;
		private Button btnClose;
		private ILonPlugInInfo[] _plugIns;

		public AvailablePlugInsForm()
		{
			InitializeComponent();
		}

		public ILonPlugInInfo[] plugIns
		{
			get { return _plugIns; }
			set
			{
				_plugIns = value;
				// The list is cleared first, so each assignment replaces the rows. A null array
				// leaves the list empty, and null entries are skipped.
				lvPlugIns.Items.Clear();
				if (_plugIns != null)
					foreach (ILonPlugInInfo info in _plugIns)
						if (info != null)
							lvPlugIns.Items.Add(new ListViewItem(new string[] { info.getShortDescription(), info.version }));
			}
		}

		private void InitializeComponent()
		{
			this.lvPlugIns = new ListView();
			this.chDescription = new ColumnHeader();
			this.chVersion = new ColumnHeader();
			this.btnClose = new Button();
			this.SuspendLayout();
			this.chDescription.Text = "Plug-in";
			this.chDescription.Width = 220;
			this.chVersion.Text = "Version";
			this.chVersion.Width = 140;
			this.lvPlugIns.Columns.AddRange(new ColumnHeader[] { this.chDescription, this.chVersion });
			this.lvPlugIns.FullRowSelect = true;
			this.lvPlugIns.Location = new Point(8, 8);
			this.lvPlugIns.Size = new Size(384, 180);
			this.lvPlugIns.View = View.Details;
			this.btnClose.DialogResult = DialogResult.OK;
			this.btnClose.Location = new Point(317, 196);
			this.btnClose.Text = "Close";
			this.AcceptButton = this.btnClose;
			this.ClientSize = new Size(400, 228);
			this.Controls.Add(this.lvPlugIns);
			this.Controls.Add(this.btnClose);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Available plug-ins";
			this.Name = "AvailablePlugInsForm";
			this.ResumeLayout(false);
		}
	}
}
