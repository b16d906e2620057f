/*
 * Numeric editor dialog that adds a label naming the sensor type, hides the inherited invalid
 * checkbox, and exposes its dialog result through IFormEditor.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.Items;
namespace JALBERIO.Common.Types.UI
{
	public class FrmAnalog : FrmNumeric,IFormEditor
	{
		internal System.Windows.Forms.Label lblSensorType;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.lblSensorType = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// lblSensorType
			// 
			this.lblSensorType.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblSensorType.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblSensorType.Location = new System.Drawing.Point(0, 3);
			this.lblSensorType.Name = "lblSensorType";
			this.lblSensorType.Size = new System.Drawing.Size(274, 24);
			this.lblSensorType.TabIndex = 30;
			this.lblSensorType.Text = "Sensor type:";
			this.lblSensorType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// FrmAnalog
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.ClientSize = new System.Drawing.Size(278, 160);
			this.Controls.Add(this.lblSensorType);
			this.MaximumSize = new System.Drawing.Size(284, 184);
			this.MinimumSize = new System.Drawing.Size(284, 184);
			this.Name = "FrmAnalog";
			this.ShowInTaskbar = false;
			this.Controls.SetChildIndex(this.chkInvalid, 0);
			this.Controls.SetChildIndex(this.lblSensorType, 0);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private System.ComponentModel.IContainer components = null;
 
		public FrmAnalog(IItem item):base(item)
		{
			InitializeComponent();
			// This must follow InitializeComponent, which creates lblSensorType and sets its
			// default text.
			lblSensorType.Text = "Sensor Type: " + this._anaType.SensorName;
			chkInvalid.Visible = false;
		}

		#region IFormEditor Members

		/// <summary>
		/// Callers holding only an IFormEditor read the form's own DialogResult through this.
		/// </summary>
		DialogResult IFormEditor.DialogResult
		{
			get	{	return	this.DialogResult;	}
		}

		#endregion
	}
}
