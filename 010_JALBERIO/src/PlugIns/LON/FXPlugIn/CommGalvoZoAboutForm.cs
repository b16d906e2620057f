/*
 * Shows a plug-in's description, version and active instance count in read-only text boxes. The
 * caller sets plugInInfo first, and each time the form becomes visible its values are copied in
 * again.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using JALBERIO.FX.Profiles;

namespace JALBERIO.PlugIns.LON.FXPlugIn
{
	public class CommGalvoZoAboutForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button okBt;
		private System.Windows.Forms.Label descrLb;
		private System.Windows.Forms.Label versionLb;
		/// <summary>
		/// This label and its text box are hidden at start, though the count is still filled in.
		/// </summary>
		private System.Windows.Forms.Label activeInstancesLb;
		private System.Windows.Forms.TextBox descrTB;
		private System.Windows.Forms.TextBox versionTB;
		private System.Windows.Forms.TextBox activeInstancesTB;
		private System.Windows.Forms.PictureBox PictureBox4;
		private System.Windows.Forms.Label label1;
		private ILonPlugInInfo _plugInInfo;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public CommGalvoZoAboutForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CommGalvoZoAboutForm));
			this.okBt = new System.Windows.Forms.Button();
			this.descrLb = new System.Windows.Forms.Label();
			this.versionLb = new System.Windows.Forms.Label();
			this.activeInstancesLb = new System.Windows.Forms.Label();
			this.descrTB = new System.Windows.Forms.TextBox();
			this.versionTB = new System.Windows.Forms.TextBox();
			this.activeInstancesTB = new System.Windows.Forms.TextBox();
			this.PictureBox4 = new System.Windows.Forms.PictureBox();
			this.label1 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// okBt
			// 
			this.okBt.Location = new System.Drawing.Point(256, 192);
			this.okBt.Name = "okBt";
			this.okBt.TabIndex = 0;
			this.okBt.Text = "OK";
			this.okBt.Click += new System.EventHandler(this.okBt_Click);
			// 
			// descrLb
			// 
			this.descrLb.Location = new System.Drawing.Point(24, 64);
			this.descrLb.Name = "descrLb";
			this.descrLb.TabIndex = 1;
			this.descrLb.Text = "Description:";
			this.descrLb.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// versionLb
			// 
			this.versionLb.Location = new System.Drawing.Point(24, 144);
			this.versionLb.Name = "versionLb";
			this.versionLb.TabIndex = 1;
			this.versionLb.Text = "Version:";
			this.versionLb.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// activeInstancesLb
			// 
			this.activeInstancesLb.Location = new System.Drawing.Point(32, 192);
			this.activeInstancesLb.Name = "activeInstancesLb";
			this.activeInstancesLb.Size = new System.Drawing.Size(56, 23);
			this.activeInstancesLb.TabIndex = 1;
			this.activeInstancesLb.Text = "Active #:";
			this.activeInstancesLb.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.activeInstancesLb.Visible = false;
			// 
			// descrTB
			// 
			this.descrTB.Location = new System.Drawing.Point(144, 64);
			this.descrTB.Multiline = true;
			this.descrTB.Name = "descrTB";
			this.descrTB.ReadOnly = true;
			this.descrTB.Size = new System.Drawing.Size(184, 64);
			this.descrTB.TabIndex = 2;
			this.descrTB.Text = "";
			// 
			// versionTB
			// 
			this.versionTB.Location = new System.Drawing.Point(144, 144);
			this.versionTB.Name = "versionTB";
			this.versionTB.ReadOnly = true;
			this.versionTB.Size = new System.Drawing.Size(184, 20);
			this.versionTB.TabIndex = 2;
			this.versionTB.Text = "";
			// 
			// activeInstancesTB
			// 
			this.activeInstancesTB.Location = new System.Drawing.Point(112, 192);
			this.activeInstancesTB.Name = "activeInstancesTB";
			this.activeInstancesTB.ReadOnly = true;
			this.activeInstancesTB.Size = new System.Drawing.Size(48, 20);
			this.activeInstancesTB.TabIndex = 2;
			this.activeInstancesTB.Text = "";
			this.activeInstancesTB.Visible = false;
			// 
			// PictureBox4
			// 
			this.PictureBox4.Image = ((System.Drawing.Image)(resources.GetObject("PictureBox4.Image")));
			this.PictureBox4.Location = new System.Drawing.Point(16, 16);
			this.PictureBox4.Name = "PictureBox4";
			this.PictureBox4.Size = new System.Drawing.Size(40, 32);
			this.PictureBox4.TabIndex = 4;
			this.PictureBox4.TabStop = false;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(64, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(240, 23);
			this.label1.TabIndex = 1;
			this.label1.Text = "Plug-In Information";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// CommGalvoZoAboutForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(338, 223);
			this.Controls.Add(this.PictureBox4);
			this.Controls.Add(this.descrTB);
			this.Controls.Add(this.descrLb);
			this.Controls.Add(this.okBt);
			this.Controls.Add(this.versionLb);
			this.Controls.Add(this.activeInstancesLb);
			this.Controls.Add(this.versionTB);
			this.Controls.Add(this.activeInstancesTB);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.Name = "CommGalvoZoAboutForm";
			this.Text = "Plug-in About";
			this.ResumeLayout(false);

		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void okBt_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult closes the form when it was opened with ShowDialog.
			this.DialogResult = DialogResult.OK;
		}

		protected override void OnVisibleChanged(EventArgs e)
		{
			base.OnVisibleChanged (e);
			// Refreshing on every show lets a reused form pick up changed info.
			if(this.Visible)
				this._updatePlugInInfo();
		}

		/// <summary>
		/// Write-only, and it must be set before the form is shown, or _updatePlugInInfo throws.
		/// </summary>
		public ILonPlugInInfo plugInInfo
		{
			set 
			{
				_plugInInfo = value;
			}
		}

		private void _updatePlugInInfo()
		{
			if(_plugInInfo == null)
				throw new Exception("Before showing the plug-in info form the plugInProperty has to be set");
			this.activeInstancesTB.Text = _plugInInfo.nActiveInstances.ToString();
			this.versionTB.Text = _plugInInfo.version;
			this.descrTB.Text = _plugInInfo.getShortDescription();
		}
	}
}
