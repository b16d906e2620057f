/*
 * A modal rename dialog: the constructor puts the current device name in the text box, Rename
 * copies the edited text into NewName and closes with OK, and Cancel closes with Cancel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.PlugIns.LON.Common
{
	public class ChangeDeviceNameForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Stays null unless Rename is clicked, so read it only after the dialog returns OK.
		/// </summary>
		public String NewName;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox deviceNameTB;
		private System.Windows.Forms.Button renameBt;
		private System.Windows.Forms.Button cancelBt;

		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ChangeDeviceNameForm));
			this.deviceNameTB = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.renameBt = new System.Windows.Forms.Button();
			this.cancelBt = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// deviceNameTB
			// 
			this.deviceNameTB.Location = new System.Drawing.Point(16, 48);
			this.deviceNameTB.Name = "deviceNameTB";
			this.deviceNameTB.Size = new System.Drawing.Size(224, 20);
			this.deviceNameTB.TabIndex = 0;
			this.deviceNameTB.Text = "";
			this.deviceNameTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(88, 23);
			this.label1.TabIndex = 1;
			this.label1.Text = "Device Name:";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// renameBt
			// 
			this.renameBt.Location = new System.Drawing.Point(72, 88);
			this.renameBt.Name = "renameBt";
			this.renameBt.TabIndex = 14;
			this.renameBt.Text = "Rename";
			this.renameBt.Click += new System.EventHandler(this.renameBt_Click);
			// 
			// cancelBt
			// 
			this.cancelBt.Location = new System.Drawing.Point(160, 88);
			this.cancelBt.Name = "cancelBt";
			this.cancelBt.TabIndex = 14;
			this.cancelBt.Text = "Cancel";
			this.cancelBt.Click += new System.EventHandler(this.cancelBt_Click);
			// 
			// ChangeDeviceNameForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(248, 117);
			this.Controls.Add(this.renameBt);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.deviceNameTB);
			this.Controls.Add(this.cancelBt);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "ChangeDeviceNameForm";
			this.Text = "Rename Device";
			this.ResumeLayout(false);

		}

		public ChangeDeviceNameForm(string deviceName)
		{
			InitializeComponent();
			this.deviceNameTB.Text = deviceName;
		}

		private void renameBt_Click(object sender, System.EventArgs e)
		{
			this.NewName = this.deviceNameTB.Text;
			this.DialogResult = DialogResult.OK;
		}

		private void cancelBt_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}


	}
}
