/*
 * A grid that acts as its own ITableModel. The base grid builds and refreshes rows through
 * GetGridCell, GetValue, GetCellStyle and GetToolTip. Check boxes and the type combo are checked
 * in the pre-validating hook, and typed text in the validating hook. Each hook maps the column to
 * one event, and pRaise turns the handler's answer into accepting or cancelling the edit. AddNode
 * keeps each node's rows in one block, so a parent's descendants follow it directly.
 */
namespace JALBERIO.FX.UI.AppPointPlugIn
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using JALBERIO.FX.Common;
	using JALBERIO.FX.Profiles;
	using JALBERIO.Common.Types;
	using JALBERIO.Common.UoM;
	using JALBERIO.UI.UserControls.TableDataGridView;

	using BaseItem = JALBERIO.FX.Common.BaseItem;

	/// <summary>
	/// The points grid of the plug-in: a JALBERIOGrid that is its own table model, with a row per
	/// TreeGridNode and the AppPointGridCells columns. An edit of a cell raises the event of its column;
	/// the edit is kept only when the handler answers Ok.
	/// </summary>
	public class TreeGrid : JALBERIOGrid, ITableModel
	{
		/// <summary>
		/// Both arrays are indexed by column number in AppPointGridCells order, so each needs an
		/// entry for every column below AppPointGridCells.Count.
		/// </summary>
		private static readonly string[] m_aHeaders = { "Name", "Type", "Type Override", "Unit", "Permanent", "Value", "Event", "Trend" };
		private static readonly int[] m_aWidths = { 220, 110, 110, 60, 70, 120, 50, 50 };

		/// <summary>
		/// Created on first use and shared by every enum point row.
		/// </summary>
		private ContextMenuStrip m_oNodeMenu = null;

		public event TreeGridValueChangedEventHandler OnSnvtTypeChanged;
		public event TreeGridValueChangedEventHandler OnPermanentChanged;
		public event TreeGridValueChangedEventHandler OnNameChanged;
		public event TreeGridValueChangedEventHandler OnValueChanged;
		public event TreeGridValueChangedEventHandler OnEventChanged;
		public event TreeGridValueChangedEventHandler OnTrendChanged;
		public event TreeGridValueChangedEventHandler OnTypeOverrideChanged;
		public event TreeGridValueChangedEventHandler OnTypeOverrideReset;

		public TreeGrid()
		{
			// Makes the base grid ask this class for its columns, cells, values and styles.
			this.TableModel = this;
			this.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
			this.InnerGrid.AllowUserToAddRows = false;
			this.InnerGrid.AllowUserToDeleteRows = false;
			this.InnerGrid.RowHeadersVisible = false;
			this.InnerGrid.SelectionMode = DataGridViewSelectionMode.CellSelect;
			this.OnCellPreValidating += new JALBERIOGridCellEventHandler(this.TreeGrid_OnCellPreValidating);
			this.OnCellValidating += new JALBERIOGridCellEventHandler(this.TreeGrid_OnCellValidating);
			this.OnCellDblClick += new JALBERIOGridCellEventHandler(this.TreeGrid_OnCellDblClick);
			// Mono's type list selects no item for the cell's value: it opens on the current type here.
			this.InnerGrid.EditingControlShowing += (s, e) =>
			{
				if (e.Control is ComboBox)
					((ComboBox)e.Control).SelectedItem = InnerGrid.CurrentCell.Value;
			};
		}

		/// <summary>
		/// The row of the current cell.
		/// </summary>
		public TreeGridNode CurrentNode
		{
			// Gives null when there is no current cell or the row is not a TreeGridNode.
			get { return InnerGrid.CurrentCell == null ? null : InnerGrid.Rows[InnerGrid.CurrentCell.RowIndex] as TreeGridNode; }
		}

		/// <summary>
		/// Adds the row under its parent's rows already in the grid (at the end for a root).
		/// </summary>
		public void AddNode(TreeGridNode oNode)
		{
			// A child goes right after the last row of its parent's subtree. Example: with the
			// parent at 3, children at 4 and 5, and a grandchild at 6, the new child is inserted
			// at 7.
			if (oNode.ParentNode == null)
				AddRow(oNode);
			else
				InsertRow(pGetLastIndex(oNode.ParentNode) + 1, oNode);
			// These are the item types whose Type cell can be a combo box in GetGridCell.
			if (oNode.ItemType == ItemTypes.NetworkItem || oNode.ItemType == ItemTypes.DeviceItem)
				oNode.LoadAvailableTypeList();
		}

		public void BindContextMenus()
		{
			foreach (DataGridViewRow oRow in InnerGrid.Rows)
				BindContextMenus((TreeGridNode)oRow);
		}

		/// <summary>
		/// The enum points get the menu that resets their type override.
		/// </summary>
		public void BindContextMenus(TreeGridNode oNode)
		{
			if (m_oNodeMenu == null)
			{
				m_oNodeMenu = new ContextMenuStrip();
				m_oNodeMenu.Items.Add("Reset type override", null, new EventHandler(this.ResetTypeOverride_Click));
			}
			// Assigning null to the other rows removes a menu left from an earlier binding.
			oNode.ContextMenuStrip = oNode.IsEnumType() && oNode.IsPoint() ? m_oNodeMenu : null;
		}

		public void CompactColumns()
		{
			foreach (DataGridViewColumn oColumn in InnerGrid.Columns)
				oColumn.Width = oColumn.Index == (int)AppPointGridCells.Name ? 100 : 10;
		}

		/// <summary>
		/// Shows the children of every root row and hides the roots themselves.
		/// </summary>
		public void ExpandAndHideAllRootNodes()
		{
			foreach (DataGridViewRow oRow in InnerGrid.Rows)
			{
				TreeGridNode oNode = (TreeGridNode)oRow;
				if (oNode.ParentNode == null)
				{
					oNode.ShowChildrenNodes();
					oNode.Visible = false;
				}
			}
		}

		public void HideRootNodesWithoutChildren()
		{
			foreach (DataGridViewRow oRow in InnerGrid.Rows)
			{
				TreeGridNode oNode = (TreeGridNode)oRow;
				if (oNode.ParentNode == null && !oNode.HasChildren)
					oNode.Visible = false;
			}
		}

		public void HideEventsColumn()
		{
			InnerGrid.Columns[(int)AppPointGridCells.Event].Visible = false;
		}

		public void HideTrendColumn()
		{
			InnerGrid.Columns[(int)AppPointGridCells.Trend].Visible = false;
		}

		public void HideTypeOverrideColumn()
		{
			InnerGrid.Columns[(int)AppPointGridCells.TypeOverride].Visible = false;
		}

		public void HideGridScrollBars()
		{
			InnerGrid.ScrollBars = ScrollBars.None;
		}

		public void SetGridBackColor(Color oColor)
		{
			SetBackColor(oColor);
			InnerGrid.DefaultCellStyle.BackColor = oColor;
		}

		private int pGetLastIndex(JALBERIOGridRow oRow)
		{
			// Recursively finds the highest row index within the subtree. Children not yet in the
			// grid (Index -1) are skipped together with their own subtrees.
			int nIndex = oRow.Index;
			if (oRow.ChildrenNodes != null)
			{
				foreach (JALBERIOGridRow oChild in oRow.ChildrenNodes)
				{
					if (oChild.Index != -1)
						nIndex = Math.Max(nIndex, pGetLastIndex(oChild));
				}
			}
			return nIndex;
		}

		/// <summary>
		/// Raises the event and tells whether its handler accepted the new value.
		/// </summary>
		private bool pRaise(TreeGridValueChangedEventHandler oEvent, object oNewValue)
		{
			// With no handler the answer is false, so the edit is cancelled.
			if (oEvent == null)
				return false;
			ValueChangedEventHandlerReturnValues eRetValue;
			oEvent(this, oNewValue, out eRetValue);
			switch (eRetValue)
			{
				case ValueChangedEventHandlerReturnValues.LimitsOverflow:
					MessageBox.Show("The limits of the device are exceeded.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
					break;
				case ValueChangedEventHandlerReturnValues.ItemNameDuplicated:
					MessageBox.Show("An item with this name already exists.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
					break;
			}
			// Undefined counts as accepted, like Ok. The two answers handled above show a message
			// and reject the edit; any other answer rejects it silently.
			return eRetValue == ValueChangedEventHandlerReturnValues.Ok || eRetValue == ValueChangedEventHandlerReturnValues.Undefined;
		}

		/// <summary>
		/// Check box clicks (Permanent, Event, Trend) and type choices.
		/// </summary>
		private void TreeGrid_OnCellPreValidating(object sender, JALBERIOGridCellEventArgs e)
		{
			// The events carry only the grid and the new value, so making the edited cell current
			// lets a handler find the row through CurrentNode.
			InnerGrid.CurrentCell = InnerGrid[e.ColumnIndex, e.RowIndex];
			TreeGridNode oNode = (TreeGridNode)e.BoundRow;
			JALBERIOCheckBoxCell oCheckBox = oNode.Cells[e.ColumnIndex] as JALBERIOCheckBoxCell;
			// A hidden or disabled check box rejects the click without raising any event.
			if (oCheckBox != null && !(oCheckBox.Enabled && oCheckBox.CheckBoxVisible))
			{
				e.Cancel = true;
				return;
			}
			switch ((AppPointGridCells)e.ColumnIndex)
			{
				case AppPointGridCells.Permanent:
					e.Cancel = !pRaise(OnPermanentChanged, e.Value);
					break;
				case AppPointGridCells.Event:
					e.Cancel = !pRaise(OnEventChanged, e.Value);
					break;
				case AppPointGridCells.Trend:
					e.Cancel = !pRaise(OnTrendChanged, e.Value);
					break;
				case AppPointGridCells.Type:
					SnvtItem oSnvt = e.Value as SnvtItem;
					// The event is raised only for a different type. The chosen item's ID text is
					// compared with the numeric ID of the current type; choosing the same type is
					// neither raised nor cancelled.
					if (oSnvt != null && oNode.ItemDataType != null && oSnvt.ID != oNode.ItemDataType.NumericID.ToString())
						e.Cancel = !pRaise(OnSnvtTypeChanged, oSnvt.ID);
					break;
			}
			// Each accepted change refreshes the row, so cells that depend on the changed setting
			// are re-read.
			if (!e.Cancel)
				oNode.Refresh();
		}

		/// <summary>
		/// Text edits: the name of a network item, the value of a permanent point.
		/// </summary>
		private void TreeGrid_OnCellValidating(object sender, JALBERIOGridCellEventArgs e)
		{
			TreeGridNode oNode = (TreeGridNode)e.BoundRow;
			string strText = Convert.ToString(e.Value);
			switch ((AppPointGridCells)e.ColumnIndex)
			{
				case AppPointGridCells.Name:
					// An unchanged name raises nothing. An empty or whitespace-only name is
					// rejected before the handler sees it.
					if (strText != oNode.ItemName)
						e.Cancel = strText.Trim().Length == 0 || !pRaise(OnNameChanged, strText);
					break;
				case AppPointGridCells.Value:
					BaseItem oItem = oNode.BoundItem as BaseItem;
					// Nothing happens when there is no item, the item has no value, or the text
					// already matches the current value.
					if (oItem == null || oItem.Value == null || strText == oItem.Value.ToString())
						break;
					// The type override, when set, decides how the text is parsed.
					IType oType = oNode.ItemTypeOverride ?? oNode.ItemDataType;
					IValue oValue;
					try
					{
						// Numeric text is parsed in the measure system of the current value.
						oValue = oType is INumericType && oItem.Value is INumericValue
							? ((INumericType)oType).CreateValue(strText, ((INumericValue)oItem.Value).System)
							: oType.CreateValue(strText);
					}
					catch (Exception)
					{
						// Text that cannot be parsed rejects the edit with no message.
						e.Cancel = true;
						break;
					}
					e.Cancel = !pRaise(OnValueChanged, oValue);
					break;
			}
		}

		/// <summary>
		/// A double click on the type override of an enum point opens its states.
		/// </summary>
		private void TreeGrid_OnCellDblClick(object sender, JALBERIOGridCellEventArgs e)
		{
			TreeGridNode oNode = (TreeGridNode)e.BoundRow;
			if (e.ColumnIndex != (int)AppPointGridCells.TypeOverride || !oNode.IsEnumType() || !oNode.IsPoint())
				return;
			InnerGrid.CurrentCell = InnerGrid[e.ColumnIndex, e.RowIndex];
			// The dialog gets the data type as its base and starts from the override when one
			// exists.
			EnumType oType = (EnumType)(oNode.ItemTypeOverride ?? oNode.ItemDataType);
			using (TypeOverrideFrm oForm = new TypeOverrideFrm((EnumType)oNode.ItemDataType, oType))
			{
				if (oForm.ShowDialog(this) == DialogResult.OK)
					pRaise(OnTypeOverrideChanged, oForm.States);
			}
		}

		private void ResetTypeOverride_Click(object sender, EventArgs e)
		{
			// Acts only when an override exists, and refreshes the row whatever the handler
			// answers.
			if (CurrentNode != null && CurrentNode.ItemTypeOverride != null)
			{
				pRaise(OnTypeOverrideReset, null);
				CurrentNode.Refresh();
			}
		}

		/// <summary>
		/// Shows the bound item's state in the row's cells.
		/// </summary>
		public void RefreshRow(JALBERIOGridRow oRow)
		{
			TreeGridNode oNode = oRow as TreeGridNode;
			if (oNode == null)
				return;
			for (int nColumn = 0; nColumn < oNode.Cells.Count; nColumn++)
			{
				DataGridViewCell oCell = oNode.Cells[nColumn];
				pSetUpCell(oNode, oCell, nColumn);
				// The type combo gets its list reloaded instead of a new cell value.
				if (nColumn == (int)AppPointGridCells.Type && oCell is DataGridViewComboBoxCell)
					oNode.LoadAvailableTypeList();
				else
				{
					object oValue = GetValue(oNode, nColumn);
					// A cell is written only when its value differs from the model value.
					if (!object.Equals(oCell.Value, oValue))
						oCell.Value = oValue;
				}
			}
		}

		private void pSetUpCell(TreeGridNode oNode, DataGridViewCell oCell, int nColumn)
		{
			JALBERIOCheckBoxCell oCheckBox = oCell as JALBERIOCheckBoxCell;
			if (oCheckBox != null)
			{
				if (nColumn == (int)AppPointGridCells.Permanent)
				{
					// The Permanent box is shown on non-field network and device items. It is
					// enabled on any network item and on items with Input direction.
					oCheckBox.CheckBoxVisible = (oNode.ItemType == ItemTypes.NetworkItem || oNode.ItemType == ItemTypes.DeviceItem) && !oNode.IsFieldItem();
					oCheckBox.Enabled = oNode.ItemType == ItemTypes.NetworkItem || oNode.Direction == JALBERIO.Common.Items.eDirection.Input;
				}
				else
				{
					// Events are logic events on the states of an enum point.
					oCheckBox.CheckBoxVisible = oNode.IsPoint();
					// Trend is enabled on any point, Event only on enum points.
					oCheckBox.Enabled = nColumn != (int)AppPointGridCells.Event || oNode.IsEnumType();
				}
			}
			// New and refreshed cells take their read-only state from GetCellStyle, so both follow
			// one rule.
			oCell.ReadOnly = GetCellStyle(oNode, nColumn).ReadOnly;
		}

		#region ITableModel Members

		public int GetColumnCount()
		{
			return (int)AppPointGridCells.Count;
		}

		public object GetColumnHeader(int column)
		{
			return m_aHeaders[column];
		}

		public int GetColumnWidth(int column)
		{
			return m_aWidths[column];
		}

		public ContextMenuStrip GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			return null;
		}

		public DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			TreeGridNode oNode = (TreeGridNode)oJALBERIOGridRow;
			DataGridViewCell oCell;
			switch ((AppPointGridCells)column)
			{
				case AppPointGridCells.Name:
					oCell = new TreeGridCell();
					break;
				case AppPointGridCells.Type:
					// The combo is used only for non-field network and device items. DisplayStyle
					// Nothing draws it without a drop-down button when it is not being edited.
					if ((oNode.ItemType == ItemTypes.NetworkItem || oNode.ItemType == ItemTypes.DeviceItem) && !oNode.IsFieldItem())
					{
						DataGridViewComboBoxCell oCombo = new DataGridViewComboBoxCell();
						oCombo.DisplayMember = "Dex";
						oCombo.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
						oCell = oCombo;
					}
					else
						oCell = new DataGridViewTextBoxCell();
					break;
				case AppPointGridCells.Permanent:
				case AppPointGridCells.Event:
				case AppPointGridCells.Trend:
					oCell = new JALBERIOCheckBoxCell();
					break;
				case AppPointGridCells.Value:
					oCell = new ValueCell();
					break;
				default:
					oCell = new DataGridViewTextBoxCell();
					break;
			}
			pSetUpCell(oNode, oCell, column);
			return oCell;
		}

		public object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			TreeGridNode oNode = (TreeGridNode)oJALBERIOGridRow;
			AppPointPlugInSvr oSvr = AppPointPlugInSvr.GetInstance();
			switch ((AppPointGridCells)column)
			{
				case AppPointGridCells.Name:
					return oNode.ItemName;
				case AppPointGridCells.Type:
					// Untyped rows and ObjectOutput rows show an empty type.
					if (oNode.ItemDataType == null || oNode.ItemType == ItemTypes.ObjectOutput)
						return "";
					return oNode.ItemDataType.NumericID.ToString();
				case AppPointGridCells.TypeOverride:
					if (oNode.BoundItem is NetworkItem)
						return oSvr.TypeOverrideToString((NetworkItem)oNode.BoundItem);
					if (oNode.BoundItem is DeviceItem)
						return oSvr.TypeOverrideToString((DeviceItem)oNode.BoundItem);
					return "";
				case AppPointGridCells.Unit:
					if (oNode.ItemDataType is INumericType)
						return ((INumericType)oNode.ItemDataType).UnitsOfMeasures[(eMeasureSystem)oSvr.MeasureSystem].Unit.Label;
					return "";
				case AppPointGridCells.Permanent:
					// The check box columns take 1 or 0.
					return oNode.IsPermanent() ? 1 : 0;
				case AppPointGridCells.Value:
					// A value is shown only for permanent points that have one.
					if (oNode.IsPermanent() && oNode.IsPoint() && ((BaseItem)oNode.BoundItem).Value != null)
						return ((BaseItem)oNode.BoundItem).Value.ToString();
					return "";
				case AppPointGridCells.Event:
					return oNode.IsPoint() && oSvr.EventExists(oNode.ItemKey) ? 1 : 0;
				case AppPointGridCells.Trend:
					return oNode.IsPoint() && oSvr.TrendExists(oNode.ItemKey) ? 1 : 0;
			}
			return "";
		}

		public JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			TreeGridNode oNode = (TreeGridNode)oJALBERIOGridRow;
			JALBERIOGridCellStyle oStyle = new JALBERIOGridCellStyle();
			// Every column starts read-only; only Name, Type and Value can become editable.
			oStyle.ReadOnly = true;
			switch ((AppPointGridCells)column)
			{
				case AppPointGridCells.Name:
					// Only non-field network items can be renamed.
					oStyle.ReadOnly = oNode.ItemType != ItemTypes.NetworkItem || oNode.IsFieldItem();
					break;
				case AppPointGridCells.Type:
					// Once the row's cells exist, the actual cell type decides. Before that, as
					// when pSetUpCell runs from GetGridCell, the same rule GetGridCell uses for
					// the combo applies.
					oStyle.ReadOnly = !(oNode.Cells.Count > column ? oNode.Cells[column] is DataGridViewComboBoxCell : (oNode.ItemType == ItemTypes.NetworkItem || oNode.ItemType == ItemTypes.DeviceItem) && !oNode.IsFieldItem());
					break;
				case AppPointGridCells.Value:
					// The value is editable only on permanent points that are not schedulers.
					oStyle.ReadOnly = !(oNode.IsPermanent() && oNode.IsPoint() && !oNode.IsScheduler());
					break;
			}
			return oStyle;
		}

		public string GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			// Only the Name column has a tooltip.
			return column == (int)AppPointGridCells.Name ? ((TreeGridNode)oJALBERIOGridRow).ToolTip : "";
		}

		void ITableModel.RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
		{
			RefreshRow(oJALBERIOGridRow);
		}

		#endregion
	}
}
