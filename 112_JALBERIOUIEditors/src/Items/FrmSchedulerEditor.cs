/*
 * Builds the designer controls, then asks SchedulerBuilder for a scheduler for the item and places
 * it as a UserControl on the form, taking the form's starting size and title from that scheduler.
 * OK stores the scheduler's NewValue in the item and closes; callers set ControlOwner and
 * StartPos, call ShowEditor, then check DialogResult before reading Value.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.UI.Editors.Items.Schedulers;

namespace JALBERIO.UI.Editors.Items
{
	/// <summary>
	/// Dialog that hosts the scheduler control built for the item and writes the scheduler's new
	/// value back to the item on OK.
	/// </summary>
	internal class FrmSchedulerEditor : System.Windows.Forms.Form, IItemEditor
	{
		private IStructItem _item;

		private System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label lblVarName;

		private IScheduler _scheduler = null;
		private System.ComponentModel.Container components = null;

		internal FrmSchedulerEditor(IStructItem item)
		{
			// InitializeComponent has to run before loadUC, which resizes the form and adds the
			// scheduler control next to the designer's buttons and label.
			InitializeComponent();

			_item = item;
			loadUC(_item);
			// A null or empty name leaves the designer text on the label.
			if (item.Name != null && item.Name != "") this.lblVarName.Text = item.Name;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.btnApply = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.lblVarName = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// btnApply
			// 
			this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnApply.Location = new System.Drawing.Point(411, 404);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(75, 23);
			this.btnApply.TabIndex = 0;
			this.btnApply.Text = "&OK";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(491, 404);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// lblVarName
			// 
			this.lblVarName.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblVarName.Location = new System.Drawing.Point(1, 0);
			this.lblVarName.Name = "lblVarName";
			this.lblVarName.Size = new System.Drawing.Size(184, 16);
			this.lblVarName.TabIndex = 23;
			this.lblVarName.Text = "Value";
			// 
			// FrmSchedulerEditor
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(568, 430);
			this.Controls.Add(this.lblVarName);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnApply);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximumSize = new System.Drawing.Size(574, 454);
			this.Name = "FrmSchedulerEditor";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Scheduler Editor";
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// The control fills the form less a 15-pixel horizontal and 80-pixel vertical margin for
		/// the label and buttons; occupancy schedulers resize the form to fit the control plus 100
		/// pixels instead.
		/// </summary>
		private void loadUC(IItem item)
		{
			_scheduler = SchedulerBuilder.GetScheduler(item);

			Size = _scheduler.DefaultContainerSize;

			this.Text = _scheduler.Title;
			// The cast throws InvalidCastException if the built scheduler is not a UserControl.
			UserControl uc = (UserControl)_scheduler;
			uc.Location = new System.Drawing.Point(5, 20);
			uc.Name = item.Name;

			// A 574 x 454 container size gives the control 559 x 374.
			int width = Size.Width - 15;
			int height = Size.Height - 80;
			uc.Size = new System.Drawing.Size(width, height);
			if (_scheduler is OccupancyScheduler)
			{
				Size = new System.Drawing.Size(Size.Width, uc.Size.Height + 100);
			}

			uc.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
			uc.TabIndex = 1;

			this.Controls.Add(uc);
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			Close();
		}

		private void btnApply_Click(object sender, System.EventArgs e)
		{
			IValue value = null;

			try
			{
				value = _scheduler.NewValue;
				// A null NewValue leaves the dialog open and the item unchanged; an exception from
				// NewValue is shown and the dialog also stays open.
				if (value != null)
				{
					DialogResult = DialogResult.OK;
					_item.Value = value;
					Close();
				}
			}
			catch (Exception err)
			{
				MessageBox.Show(err.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}

		#region IItemEditor Members
		public IValue Value
		{
			get { return _item.Value; }
		}

		public void ShowEditor()
		{
			ShowDialog();
		}

		public System.Windows.Forms.Control ControlOwner
		{
			get { return this.Owner; }
			// A control that is not a Form sets Owner to null.
			set { this.Owner = value as Form; }
		}

		public System.Windows.Forms.FormStartPosition StartPos
		{
			get { return this.StartPosition; }
			set { this.StartPosition = value; }
		}

		/// <summary>
		/// This is an explicit implementation because Form already has its own settable
		/// DialogResult property.
		/// </summary>
		DialogResult IItemEditor.DialogResult
		{
			get { return this.DialogResult; }
		}
		#endregion
	}
}
