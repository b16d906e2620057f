/*
 * Dialog that enables OK only while the text is a 12-digit hex Neuron ID and returns it trimmed
 * and lower-cased.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace CommGalvoZoExpress
{
	/// <summary>
	/// Asks the Neuron ID (12 hex digits) of a device to add to the network.
	/// </summary>
	public class AddByNeuronIDForm : Form
	{
		private Label lblNeuronID;
		private TextBox txtNeuronID;
		private Button btnOK;
		private Button btnCancel;

		public AddByNeuronIDForm()
		{
			InitializeComponent();
			txtNeuronID.TextChanged += new EventHandler(txtNeuronID_TextChanged);
		}

		public string neuronID
		{
			get { return txtNeuronID.Text.Trim().ToLower(); }
			set { txtNeuronID.Text = value; }
		}

		private void txtNeuronID_TextChanged(object sender, EventArgs e)
		{
			long dummy;
			// For example, "0001A2B3C4D5" passes, but "0x01A2B3C4D5" fails because
			// AllowHexSpecifier rejects the prefix; 12 hex digits always fit in a long.
			btnOK.Enabled = txtNeuronID.Text.Trim().Length == 12 &&
				long.TryParse(txtNeuronID.Text.Trim(), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, out dummy);
		}

		private void InitializeComponent()
		{
			this.lblNeuronID = new Label();
			this.txtNeuronID = new TextBox();
			this.btnOK = new Button();
			this.btnCancel = new Button();
			this.SuspendLayout();
			this.lblNeuronID.Location = new Point(8, 12);
			this.lblNeuronID.Size = new Size(80, 20);
			this.lblNeuronID.Text = "Neuron ID:";
			this.txtNeuronID.Location = new Point(92, 10);
			this.txtNeuronID.MaxLength = 12;
			this.txtNeuronID.Size = new Size(140, 20);
			this.btnOK.DialogResult = DialogResult.OK;
			this.btnOK.Enabled = false;
			this.btnOK.Location = new Point(76, 44);
			this.btnOK.Text = "OK";
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(157, 44);
			this.btnCancel.Text = "Cancel";
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(244, 78);
			this.Controls.Add(this.lblNeuronID);
			this.Controls.Add(this.txtNeuronID);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Add device by Neuron ID";
			this.Name = "AddByNeuronIDForm";
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
