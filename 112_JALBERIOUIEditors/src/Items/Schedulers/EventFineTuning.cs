/*
 * Fills two up-down time pickers from the appointment. On OK it rebuilds both times from the
 * pickers' hours and minutes and drops their seconds. An end that is not after the begin is
 * refused with a warning, and the dialog stays open. Cancel closes without touching the
 * appointment.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using ComponentGo.Calendars;

namespace JALBERIO.UI.Editors.Items.Schedulers
{
	/// <summary>
	/// Lets the user set the begin and end time of an event to the minute. The appointment keeps
	/// its day and is changed only on OK; an end of 23:59 is the end of the day (23:59:59).
	/// </summary>
	internal class EventFineTuning : System.Windows.Forms.Form
	{
		private Appointment _appointment;

		private System.Windows.Forms.Label lblBegin;
		private System.Windows.Forms.Label lblEnd;
		internal System.Windows.Forms.DateTimePicker dtpBegin;
		internal System.Windows.Forms.DateTimePicker dtpEnd;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnCancel;

		public EventFineTuning(Appointment ap)
		{
			InitializeComponent();
			_appointment = ap;
			dtpBegin.Value = ap.DateBegin;
			dtpEnd.Value = ap.DateEnd;
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Both times sit on the begin's day: pickers at 09:15 and 10:30 give that day at
			// 09:15:00 and 10:30:00.
			DateTime day = _appointment.DateBegin.Date;
			DateTime begin = day.Add(new TimeSpan(dtpBegin.Value.Hour, dtpBegin.Value.Minute, 0));
			DateTime end = day.Add(new TimeSpan(dtpEnd.Value.Hour, dtpEnd.Value.Minute, 0));
			// With 23:59 the end becomes 23:59:59, so begin and end both at 23:59 still pass the
			// check below.
			if (end.Hour == 23 && end.Minute == 59)
				end = end.AddSeconds(59);
			if (end <= begin)
			{
				MessageBox.Show(this, "The event must end after it begins.", "Fine Tuning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}
			_appointment.DateBegin = begin;
			_appointment.DateEnd = end;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		private void InitializeComponent()
		{
			this.lblBegin = new System.Windows.Forms.Label();
			this.lblEnd = new System.Windows.Forms.Label();
			this.dtpBegin = new System.Windows.Forms.DateTimePicker();
			this.dtpEnd = new System.Windows.Forms.DateTimePicker();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblBegin
			// 
			this.lblBegin.Location = new System.Drawing.Point(8, 12);
			this.lblBegin.Name = "lblBegin";
			this.lblBegin.Size = new System.Drawing.Size(48, 16);
			this.lblBegin.Text = "Begin";
			// 
			// dtpBegin
			// 
			this.dtpBegin.CustomFormat = "HH:mm";
			this.dtpBegin.Format = System.Windows.Forms.DateTimePickerFormat.Custom;
			this.dtpBegin.Location = new System.Drawing.Point(60, 8);
			this.dtpBegin.Name = "dtpBegin";
			this.dtpBegin.ShowUpDown = true;
			this.dtpBegin.Size = new System.Drawing.Size(80, 20);
			this.dtpBegin.TabIndex = 0;
			// 
			// lblEnd
			// 
			this.lblEnd.Location = new System.Drawing.Point(8, 40);
			this.lblEnd.Name = "lblEnd";
			this.lblEnd.Size = new System.Drawing.Size(48, 16);
			this.lblEnd.Text = "End";
			// 
			// dtpEnd
			// 
			this.dtpEnd.CustomFormat = "HH:mm";
			this.dtpEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom;
			this.dtpEnd.Location = new System.Drawing.Point(60, 36);
			this.dtpEnd.Name = "dtpEnd";
			this.dtpEnd.ShowUpDown = true;
			this.dtpEnd.Size = new System.Drawing.Size(80, 20);
			this.dtpEnd.TabIndex = 1;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(8, 68);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(64, 23);
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "&OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(78, 68);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(64, 23);
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// EventFineTuning
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(150, 98);
			this.Controls.Add(this.lblBegin);
			this.Controls.Add(this.dtpBegin);
			this.Controls.Add(this.lblEnd);
			this.Controls.Add(this.dtpEnd);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "EventFineTuning";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Fine Tuning";
			this.ResumeLayout(false);
		}
	}
}
