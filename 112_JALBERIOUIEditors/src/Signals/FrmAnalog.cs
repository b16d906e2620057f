/*
 * Numeric value editor form for an analog signal. It adds a sensor-type label above the inherited
 * controls and hides the invalid checkbox.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using JALBERIO.Common.Types;

namespace JALBERIO.UI.Editors.Signals
{
	internal class FrmAnalog : Editors.Items.FrmNumeric, JALBERIO.Common.Items.IItemEditor
	{
        internal System.Windows.Forms.Label lblSensorType;
		private System.ComponentModel.IContainer components;
		public FrmAnalog(string caption, INumericType oType, INumericValue oValue):base(caption, oType, oValue)
		{
			// InitializeComponent creates lblSensorType, so it must run before the label text is
			// set from the inherited _anaType.
			InitializeComponent();
            lblSensorType.Text = "Sensor Type: " + _anaType.SignalName;
            this.chkInvalid.Visible = false;
		}
        /// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// The components container is disposed only when disposing is true, while the base
			// cleanup always runs.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.lblSensorType = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblSensorType
            // 
            this.lblSensorType.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblSensorType.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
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

        #region IItemEditor Members

        /// <summary>
        /// Explicit IItemEditor member that hands back the form's own DialogResult.
        /// </summary>
        System.Windows.Forms.DialogResult JALBERIO.Common.Items.IItemEditor.DialogResult
        {
            get
            {
                return this.DialogResult;
            }
        }

        #endregion
    }
}
