/*
 * Dialog that loads eight settings from an AppSetting into its controls and falls back to defaults
 * when a key is missing or not an integer. Clicking OK writes all eight back into that same
 * AppSetting object. Cancel has no handler, so it leaves the object as it was.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CommGalvoZoExpress
{
	/// <summary>
	/// Edits the program settings (the keys Engine.loadConfiguration reads); OK writes them into
	/// appSetting.
	/// </summary>
	public class ConfigForm : Form
	{
		private AppSetting _appSetting;
		private ComboBox cmbDatabaseMode;
		private TextBox txtCatalogPath;
		private CheckBox chkUpdateCatalog;
		private TextBox txtDomainBytes;
		private ComboBox cmbUnitOfMeasure;
		private CheckBox chkLocalAddress;
		private NumericUpDown numSubnet;
		private NumericUpDown numNode;
		private Button btnOK;
		private Button btnCancel;

		public ConfigForm(AppSetting appSetting)
		{
			InitializeComponent();
			_appSetting = appSetting;
			// The stored database mode is the combo's index, so reordering the items changes what
			// each stored number means.
			cmbDatabaseMode.SelectedIndex = toInt(appSetting.Retrieve("DatabaseMode"), (int)eDBOpenMode.clearAlways);
			txtCatalogPath.Text = Convert.ToString(appSetting.Retrieve("CatalogPath"));
			chkUpdateCatalog.Checked = toInt(appSetting.Retrieve("UpdateCatalogOnDownload"), 0) != 0;
			txtDomainBytes.Text = Convert.ToString(appSetting.Retrieve("DomainBytes"));
			cmbUnitOfMeasure.SelectedIndex = toInt(appSetting.Retrieve("UnitOfMeasure"), 0);
			chkLocalAddress.Checked = toInt(appSetting.Retrieve("LocalAddressMode"), 0) != 0;
			// Out-of-range stored values are pulled into the control's range rather than rejected:
			// a stored 300 becomes 255, 0 becomes 1, and a missing or non-numeric value gives 126.
			numSubnet.Value = Math.Max(numSubnet.Minimum, Math.Min(numSubnet.Maximum, toInt(appSetting.Retrieve("LocalSubnet"), 126)));
			numNode.Value = Math.Max(numNode.Minimum, Math.Min(numNode.Maximum, toInt(appSetting.Retrieve("LocalNode"), 45)));
			btnOK.Click += new EventHandler(btnOK_Click);
		}

		public AppSetting appSetting
		{
			get { return _appSetting; }
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// Only OK writes back. Each control is stored as an int or a string, and the
			// checkboxes are stored as 1 or 0.
			_appSetting.Update("DatabaseMode", cmbDatabaseMode.SelectedIndex, true);
			_appSetting.Update("CatalogPath", txtCatalogPath.Text, true);
			_appSetting.Update("UpdateCatalogOnDownload", chkUpdateCatalog.Checked ? 1 : 0, true);
			_appSetting.Update("DomainBytes", txtDomainBytes.Text, true);
			_appSetting.Update("UnitOfMeasure", cmbUnitOfMeasure.SelectedIndex, true);
			_appSetting.Update("LocalAddressMode", chkLocalAddress.Checked ? 1 : 0, true);
			_appSetting.Update("LocalSubnet", (int)numSubnet.Value, true);
			_appSetting.Update("LocalNode", (int)numNode.Value, true);
		}

		private static int toInt(object value, int defaultValue)
		{
			int result;
			// Parses the value's string form, so an int and a numeric string both work. Null, or
			// text such as "abc", gives defaultValue.
			return value != null && int.TryParse(value.ToString(), out result) ? result : defaultValue;
		}

		private void InitializeComponent()
		{
			this.cmbDatabaseMode = new ComboBox();
			this.txtCatalogPath = new TextBox();
			this.chkUpdateCatalog = new CheckBox();
			this.txtDomainBytes = new TextBox();
			this.cmbUnitOfMeasure = new ComboBox();
			this.chkLocalAddress = new CheckBox();
			this.numSubnet = new NumericUpDown();
			this.numNode = new NumericUpDown();
			this.btnOK = new Button();
			this.btnCancel = new Button();
			this.SuspendLayout();
			string[] labels = { "Network database:", "Catalog path:", "", "Domain bytes:", "Units:", "", "Local subnet:", "Local node:" };
			for (int i = 0; i < labels.Length; i++)
				if (labels[i] != "")
					this.Controls.Add(new Label() { Text = labels[i], Location = new Point(8, 12 + 28 * i), Size = new Size(110, 20) });
			this.cmbDatabaseMode.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbDatabaseMode.Items.AddRange(new object[] { "Always clear", "Clear if possible", "Attach" });
			this.cmbDatabaseMode.Location = new Point(120, 10);
			this.cmbDatabaseMode.Size = new Size(260, 21);
			this.txtCatalogPath.Location = new Point(120, 38);
			this.txtCatalogPath.Size = new Size(260, 20);
			this.chkUpdateCatalog.Location = new Point(120, 66);
			this.chkUpdateCatalog.Size = new Size(260, 20);
			this.chkUpdateCatalog.Text = "Update the catalog on download";
			this.txtDomainBytes.Location = new Point(120, 94);
			this.txtDomainBytes.Size = new Size(260, 20);
			this.cmbUnitOfMeasure.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbUnitOfMeasure.Items.AddRange(new object[] { "SI", "US" });
			this.cmbUnitOfMeasure.Location = new Point(120, 122);
			this.cmbUnitOfMeasure.Size = new Size(260, 21);
			this.chkLocalAddress.Location = new Point(120, 150);
			this.chkLocalAddress.Size = new Size(260, 20);
			this.chkLocalAddress.Text = "Use this local address";
			this.numSubnet.Location = new Point(120, 178);
			this.numSubnet.Minimum = 1;
			this.numSubnet.Maximum = 255;
			this.numNode.Location = new Point(120, 206);
			this.numNode.Minimum = 1;
			this.numNode.Maximum = 127;
			this.btnOK.DialogResult = DialogResult.OK;
			this.btnOK.Location = new Point(224, 240);
			this.btnOK.Text = "OK";
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(305, 240);
			this.btnCancel.Text = "Cancel";
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(392, 272);
			this.Controls.AddRange(new Control[] { this.cmbDatabaseMode, this.txtCatalogPath, this.chkUpdateCatalog, this.txtDomainBytes,
				this.cmbUnitOfMeasure, this.chkLocalAddress, this.numSubnet, this.numNode, this.btnOK, this.btnCancel });
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Configuration";
			this.Name = "ConfigForm";
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
