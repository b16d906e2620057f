/*
 * A modal dialog that edits an item's two-state value as ON or OFF. The constructor and the Value
 * setter store the type and value and call load, which sets the radio buttons and the status
 * image. OK rebuilds the value from the type with state 1 or 0 before closing. Cancel leaves the
 * stored value unchanged. Callers open the dialog with ShowEditor and then check DialogResult
 * before reading Value.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using JALBERIO.Common.Types;
using JALBERIO.Common.Types.Signals;
using JALBERIO.Common.Items;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Exceptions;

namespace JALBERIO.Common.Types.UI
{
	public class FrmDigital : System.Windows.Forms.Form, IFormEditor, IItemEditor
	{
		#region Variables
		private IEnumType _digitType = null;
		private IEnumValue _enumValue = null;
		private string _name = null;
		#endregion

		#region Constructors - destructor

		public FrmDigital(IItem item)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			_name = item.Name;
			// item.Type must be an IEnumType and item.Value an IEnumValue, or these casts throw.
			// A null value is shown as Off.
			_digitType = (IEnumType)item.Type;
			_enumValue = (IEnumValue)item.Value;

			load();
		}

		#endregion

		#region Private methods

		/// <summary>
		/// This method loads dialog controls
		/// </summary>
		private void load()
		{
			grpbxDigital.Text = _name;

			if ( _enumValue != null )
			{
				// Only state value 1 counts as On; any other value is shown as Off.
				if ( _enumValue.ToState().Value == 1 )
				{
					rdbtnOn.Checked = true;
					lblStatus.Image = picON.Image;
				}
				else
				{
					rdbtnOff.Checked = true;
					lblStatus.Image = picOFF.Image;
				}
			}
			else
			{
				rdbtnOff.Checked = true;
				lblStatus.Image = picOFF.Image;
			}
		}

		#endregion

		#region IFormEditor implementation

		public IValue Value
		{
			get	{ return _enumValue; }
			set	
			{ 
				// Unlike the constructor, this setter needs value.Type to be a DigitalType, and a
				// null value throws here.
				_digitType = (DigitalType)value.Type;
				_enumValue = (IEnumValue)value;
				load();
			}
		}

		public void ShowEditor()
		{
			ShowDialog();
		}

		public MeasureSystem UnitsSystem
		{
			// Units do not apply to an on/off value, so the setting is ignored.
			set	{  }
		}

		public System.Windows.Forms.Control ControlOwner
		{
			get { return this.Owner; }
			// A control that is not a Form leaves Owner set to null.
			set { this.Owner = value as Form; }
		}

		public System.Windows.Forms.FormStartPosition StartPos
		{
			get { return this.StartPosition; }
			set { this.StartPosition = value; }
		}

		DialogResult IFormEditor.DialogResult
		{
			get { return this.DialogResult; } 
		}

		#endregion

		#region Windows Form Designer generated code

		internal System.Windows.Forms.GroupBox grpbxDigital;
		/// <summary>
		/// Hidden image holders; load and rdbtnOn_CheckedChanged copy their images into lblStatus.
		/// </summary>
		internal System.Windows.Forms.PictureBox picOFF;
		internal System.Windows.Forms.PictureBox picON;
		internal System.Windows.Forms.RadioButton rdbtnOff;
		internal System.Windows.Forms.RadioButton rdbtnOn;
		internal System.Windows.Forms.Label lblStatus;
		internal System.Windows.Forms.Button btnCancel;
		internal System.Windows.Forms.Button btnOK;
		private System.ComponentModel.IContainer components = null;
		#endregion

		#region Event handlers

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			int val = (rdbtnOn.Checked ? 1 : 0 );

			// The type must define states with values 0 and 1, or CreateValue throws
			// OutOfRangeException before the dialog closes.
			_enumValue = _digitType.CreateValue(val);

			this.DialogResult = DialogResult.OK;
			this.Close();
		}
		
		#endregion		
	
		/// <summary>
		/// Only rdbtnOn is wired to this handler. Both buttons share grpbxDigital, so checking OFF
		/// unchecks ON and still runs it.
		/// </summary>
		private void rdbtnOn_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rdbtnOn.Checked)
			{
				lblStatus.Image = picON.Image;
			}
			else
			{
				lblStatus.Image = picOFF.Image;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmDigital));
			this.grpbxDigital = new System.Windows.Forms.GroupBox();
			this.picOFF = new System.Windows.Forms.PictureBox();
			this.picON = new System.Windows.Forms.PictureBox();
			this.rdbtnOff = new System.Windows.Forms.RadioButton();
			this.rdbtnOn = new System.Windows.Forms.RadioButton();
			this.lblStatus = new System.Windows.Forms.Label();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.grpbxDigital.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.picOFF)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.picON)).BeginInit();
			this.SuspendLayout();
			// 
			// grpbxDigital
			// 
			this.grpbxDigital.Controls.Add(this.picOFF);
			this.grpbxDigital.Controls.Add(this.picON);
			this.grpbxDigital.Controls.Add(this.rdbtnOff);
			this.grpbxDigital.Controls.Add(this.rdbtnOn);
			this.grpbxDigital.Controls.Add(this.lblStatus);
			this.grpbxDigital.Location = new System.Drawing.Point(2, 2);
			this.grpbxDigital.Name = "grpbxDigital";
			this.grpbxDigital.Size = new System.Drawing.Size(160, 88);
			this.grpbxDigital.TabIndex = 7;
			this.grpbxDigital.TabStop = false;
			this.grpbxDigital.Text = "GroupBox1";
			// 
			// picOFF
			// 
			this.picOFF.Image = ((System.Drawing.Image)(resources.GetObject("picOFF.Image")));
			this.picOFF.Location = new System.Drawing.Point(120, 8);
			this.picOFF.Name = "picOFF";
			this.picOFF.Size = new System.Drawing.Size(16, 16);
			this.picOFF.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.picOFF.TabIndex = 7;
			this.picOFF.TabStop = false;
			this.picOFF.Visible = false;
			// 
			// picON
			// 
			this.picON.Image = ((System.Drawing.Image)(resources.GetObject("picON.Image")));
			this.picON.Location = new System.Drawing.Point(104, 8);
			this.picON.Name = "picON";
			this.picON.Size = new System.Drawing.Size(16, 16);
			this.picON.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.picON.TabIndex = 6;
			this.picON.TabStop = false;
			this.picON.Visible = false;
			// 
			// rdbtnOff
			// 
			this.rdbtnOff.Appearance = System.Windows.Forms.Appearance.Button;
			this.rdbtnOff.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.rdbtnOff.Location = new System.Drawing.Point(104, 24);
			this.rdbtnOff.Name = "rdbtnOff";
			this.rdbtnOff.Size = new System.Drawing.Size(48, 48);
			this.rdbtnOff.TabIndex = 3;
			this.rdbtnOff.Text = "OFF";
			this.rdbtnOff.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// rdbtnOn
			// 
			this.rdbtnOn.Appearance = System.Windows.Forms.Appearance.Button;
			this.rdbtnOn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.rdbtnOn.Location = new System.Drawing.Point(56, 24);
			this.rdbtnOn.Name = "rdbtnOn";
			this.rdbtnOn.Size = new System.Drawing.Size(48, 48);
			this.rdbtnOn.TabIndex = 2;
			this.rdbtnOn.Text = "ON";
			this.rdbtnOn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.rdbtnOn.CheckedChanged += new System.EventHandler(this.rdbtnOn_CheckedChanged);
			// 
			// lblStatus
			// 
			this.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblStatus.Location = new System.Drawing.Point(8, 24);
			this.lblStatus.Name = "lblStatus";
			this.lblStatus.Size = new System.Drawing.Size(48, 48);
			this.lblStatus.TabIndex = 5;
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(90, 98);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(72, 24);
			this.btnCancel.TabIndex = 6;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(2, 98);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(72, 24);
			this.btnOK.TabIndex = 5;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// FrmDigital
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(164, 124);
			this.Controls.Add(this.grpbxDigital);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximumSize = new System.Drawing.Size(170, 148);
			this.MinimumSize = new System.Drawing.Size(170, 148);
			this.Name = "FrmDigital";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Edit Value";
			this.grpbxDigital.ResumeLayout(false);
			this.grpbxDigital.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.picOFF)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.picON)).EndInit();
			this.ResumeLayout(false);

		}
	}
}
