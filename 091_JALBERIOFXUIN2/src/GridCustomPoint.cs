using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.N2
{
	/// <summary>
	/// DataGridView for custom (structured) points: one DataGridViewRowCustomPoint per item, only
	/// the exposure checkbox is editable. InitializeComponent must be called and Controller set
	/// before the grid is shown or edited.
	/// </summary>
	public class GridCustomPoint : System.Windows.Forms.DataGridView
	{
		private Controller _controller;
		private System.ComponentModel.IContainer components = null;

		public GridCustomPoint() {}

		public Controller Controller
		{
			get { return _controller; }
			set { _controller = value; }
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		public void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			foreach (string header in new string[] { "Name", "Type", "Unit", "Permanent Storage", "Record Length", "On The Network" })
			{
				DataGridViewTextBoxColumn column = new DataGridViewTextBoxColumn();
				column.HeaderText = header;
				this.Columns.Add(column);
			}
			this.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnCellClick);
			this.CellContentDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnCellClick);
		}

		/// <summary>
		/// Monitor click event to detect access on network
		/// </summary>
		private void OnCellClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			DataGridViewRowCustomPoint dataGridRow;

			if (e.ColumnIndex == System.Convert.ToInt32(DataGridViewRowCustomPoint.eColumnType.OnTheNetwork)
				&& e.RowIndex != -1)
			{
				dataGridRow = (DataGridViewRowCustomPoint)Rows[e.RowIndex];
				dataGridRow.Cells[e.ColumnIndex].Value = (bool)dataGridRow.Cells[e.ColumnIndex].EditedFormattedValue;
				_controller.EnableCustomPoint(dataGridRow, (bool)dataGridRow.Cells[e.ColumnIndex].Value);
			}
		}
	}
}
