/*
 * Lets the user choose which states of an enum type to keep and what to rename them. One grid row
 * is built per state of the point's own type, pre-filled from an existing override. The States
 * getter turns the checked rows back into a state list.
 */
namespace JALBERIO.FX.UI.AppPointPlugIn
{
	using System;
	using System.Windows.Forms;
	using JALBERIO.Common.Types;

	/// <summary>
	/// The states of an enum point's type override: each state of the point's type, whether it is kept
	/// and the name the user gives it (TypeOverrideGridColumns).
	/// </summary>
	public class TypeOverrideFrm : Form
	{
		private DataGridView grid;
		private Button btnOk;
		private Button btnCancel;

		public TypeOverrideFrm(EnumType oType, EnumType oOverride)
		{
			this.Text = "Type Override";
			this.ClientSize = new System.Drawing.Size(360, 300);
			this.StartPosition = FormStartPosition.CenterParent;
			this.grid = new DataGridView();
			this.grid.Name = "grid";
			this.grid.Dock = DockStyle.Top;
			this.grid.Height = 255;
			this.grid.AllowUserToAddRows = false;
			this.grid.AllowUserToDeleteRows = false;
			this.grid.RowHeadersVisible = false;
			// Columns are addressed by TypeOverrideGridColumns indices, so the order they are
			// added in fixes what those indices address.
			this.grid.Columns.Add(new DataGridViewCheckBoxColumn());
			this.grid.Columns.Add("Value", "Value");
			this.grid.Columns.Add("UserName", "Name");
			this.grid.Columns[(int)TypeOverrideGridColumns.Enabled].HeaderText = "Enabled";
			this.grid.Columns[(int)TypeOverrideGridColumns.Value].ReadOnly = true;
			this.btnOk = new Button();
			this.btnOk.Name = "btnOk";
			this.btnOk.Text = "OK";
			this.btnOk.Location = new System.Drawing.Point(190, 265);
			this.btnOk.DialogResult = DialogResult.OK;
			this.btnCancel = new Button();
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Location = new System.Drawing.Point(275, 265);
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.Controls.Add(this.grid);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.btnCancel);
			this.AcceptButton = this.btnOk;
			this.CancelButton = this.btnCancel;

			foreach (IState oState in oType.States)
			{
				string strName = null;
				// When several override states share a value, the last one's name wins.
				foreach (IState oOverrideState in oOverride.States)
				{
					if (oOverrideState.Value == oState.Value)
						strName = oOverrideState.Name;
				}
				// A state is checked only if the override has its value. If the type has 2 "Off"
				// and the override has 2 "Stopped", the row is (true, 2, "Stopped"); with no
				// override state 2, it is (false, 2, "Off").
				this.grid.Rows.Add(strName != null, oState.Value, strName ?? oState.Name);
			}
		}

		/// <summary>
		/// The kept states under their names.
		/// </summary>
		public States States
		{
			get
			{
				// Commits the cell still being edited, so a checkbox or name changed last is read.
				this.grid.EndEdit();
				States oStates = new States();
				foreach (DataGridViewRow oRow in this.grid.Rows)
				{
					if (Convert.ToBoolean(oRow.Cells[(int)TypeOverrideGridColumns.Enabled].Value))
						oStates.Add(new State(Convert.ToString(oRow.Cells[(int)TypeOverrideGridColumns.UserName].Value), Convert.ToInt32(oRow.Cells[(int)TypeOverrideGridColumns.Value].Value)));
				}
				return oStates;
			}
		}
	}
}
