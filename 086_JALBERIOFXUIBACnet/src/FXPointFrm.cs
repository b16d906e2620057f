/*
 * Shows a modal pick list of BACnet items in a grid and reports the chosen row through
 * FXBACnetItem. The form is its own ITableModel, so the grid asks it for the column count,
 * headers, widths, cell types, styles and values. _isSwPoint switches all of these between an
 * application-point layout and an object layout. The constructor stores the rows, builds the
 * designer controls, fills the grid and preselects the row that matches the caller's property, and
 * only then wires the handlers. _currentRowIndx is shared state: the initial selection and row
 * changes write it, and FXBACnetItem reads it when the dialog closes.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Drawing;

using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.UI.BACnet
{
	internal partial class FXPointFrm : Form, ITableModel
	{
		/// <summary>
		/// Rows supplied by the caller. The model reads _rows[0], and in point mode also _rows[1],
		/// so the list needs those entries.
		/// </summary>
		private List<JALBERIOGridRow> _rows = null;
		/// <summary>
		/// Grid row index of the current selection, read by FXBACnetItem.
		/// </summary>
		private int _currentRowIndx = 0;
		private bool _isSwPoint = false;
		private bool _hierarchicalView = false;

		internal const string CAT_VOLATILE_INPS_TXT = "Volatile Inputs";
		internal const string CAT_PERMANENT_INPS_TXT = "Permanent Inputs";
		internal const string CAT_OUTPUTS_TXT = "Outputs";
		private const string FRM_CAPTION_FX_APP_POINTS = "Select an application point";
		private const string FRM_CAPTION_FX_OBJECTS = "Select an object";

		#region eUIFXPoints enum
		/// <summary>
		/// Column indexes used by every switch in the model methods, in both modes; each member's
		/// attribute text is its header in point mode.
		/// </summary>
		internal enum eUIFXPointsColumns
		{
			[EnumAttribute("Point Name")]
			Name = 0,

			[EnumAttribute("Data Type")]
			DataType = 1,

			[EnumAttribute("Unit of Meausure")]
			UoM = 2
		}
		#endregion

		#region eUIFXObjects enum
		/// <summary>
		/// Used only for header text in object mode, where column 1 shows a unit label and column 2
		/// shows a point name.
		/// </summary>
		internal enum eUIFXObjectsColumns
		{
			[EnumAttribute("Object Name")]
			Name = 0,

			[EnumAttribute("Unit of Meausure")]
			UoM = 1,

			[EnumAttribute("Point Name")]
			Point = 2
		}
		#endregion

		#region Ctors
		/// <summary>
		/// _rows and _measureSystem must be set before _initControls, because AddRow triggers the
		/// model callbacks that read them. The handlers are attached last, so the initial
		/// CurrentCell assignment does not run grdFXPoint_OnCurrentRowChange.
		/// </summary>
		internal FXPointFrm(JALBERIOGridRow uiBacProp, List<JALBERIOGridRow> rows, MeasureSystem measureSystem)
		{
			_rows = rows;
			_measureSystem = measureSystem;

			InitializeComponent();

			_initControls(uiBacProp);
			_associateEvents();
		}
		#endregion

		#region EventHandlers
		/// <summary>
		/// btnOK's DialogResult is OK, so the button has already set that result. When the current
		/// row holds no IFXBACnetItem, this replaces it with Cancel. That can happen because
		/// _retriveCurrentItem may enable OK on a non-item row.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			if (FXBACnetItem == null)
			{
				this.DialogResult = DialogResult.Cancel;
			}

			this.Close();
		}
		private void grdFXPoint_OnCellDblClick(object sender, JALBERIOGridCellEventArgs e)
		{
			// Without an item, the result is left as it was, which is Cancel from _initControls.
			if (FXBACnetItem != null)
			{
				this.DialogResult = DialogResult.OK;
			}

			this.Close();
		}

		private void grdFXPoint_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Enter)
			{
				// Unhooks the row-change handler, so a row change raised after this key press no
				// longer moves _currentRowIndx, and FXBACnetItem reports the row that was current
				// when Enter was pressed.
				grdFXPoint.OnCurrentRowChange -= new JALBERIOGridCellEventHandler(grdFXPoint_OnCurrentRowChange);

				if (FXBACnetItem != null)
				{
					this.DialogResult = DialogResult.OK;
				}

				this.Close();
			}
		}

		private void grdFXPoint_OnCurrentRowChange(object sender, JALBERIOGridCellEventArgs e)
		{
			// Rows not bound to an IFXBACnetItem disable OK, so they cannot be confirmed with the
			// button.
			btnOK.Enabled = e.BoundRow.BoundItem is IFXBACnetItem;
			_currentRowIndx = e.RowIndex;
		}
		#endregion

		#region Public properties
		internal IFXBACnetItem FXBACnetItem
		{
			get
			{
				// Indexes the grid's rows, not _rows.
				JALBERIOGridRow row = (JALBERIOGridRow)grdFXPoint.Rows[_currentRowIndx];

				if (row.BoundItem is IFXBACnetItem)
				{
					return (IFXBACnetItem)row.BoundItem;
				}
				return null;
			}
		}
		#endregion

		#region Private methods
		private void _initControls(JALBERIOGridRow uiBacProp)
		{
			// Cancel is the default, so closing the form any other way reports no selection.
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel;

			this.Text = FRM_CAPTION_FX_OBJECTS;

			if (uiBacProp.BoundItem is IFXSwBACnetItemProperty)
			{
				this.Text = FRM_CAPTION_FX_APP_POINTS;
				_isSwPoint = true;
			}

			// Only the first row decides whether every Name cell is a tree cell or a flat
			// text-image cell; an empty list throws here.
			_hierarchicalView = _rows[0].HasChildren;

			// The model is assigned before AddRow so it is in place when the grid builds the rows'
			// cells.
			grdFXPoint.TableModel = this;
			grdFXPoint.AddRow(_rows);

			_retriveCurrentItem(uiBacProp);
		}

		private void _associateEvents()
		{
			btnOK.Click += new EventHandler(btnOK_Click);
			grdFXPoint.InnerGrid.KeyDown += new KeyEventHandler(grdFXPoint_KeyDown);
			grdFXPoint.OnCellDblClick += new JALBERIOGridCellEventHandler(grdFXPoint_OnCellDblClick);
			grdFXPoint.OnCurrentRowChange += new JALBERIOGridCellEventHandler(grdFXPoint_OnCurrentRowChange);
		}

		/// <summary>
		/// Selects the row whose item is the same instance as the property's current Item. While
		/// scanning, initialRowIndx tracks the last item row seen. Example: for rows folder(0),
		/// A(1), B(2) and Item B, row 2 is selected. If Item is some other instance C, the loop
		/// finishes with initialRowIndx 2, so B is selected. If Item is null, row 0 is selected.
		/// </summary>
		private void _retriveCurrentItem(JALBERIOGridRow uiBacProp)
		{
			int initialRowIndx = 0;
			btnOK.Enabled = false;

			if (_rows.Count != 0)
			{
				// The caller's row must be bound to an IFXBACnetItemProperty, or this cast throws.
				IFXBACnetItemProperty bacP = (IFXBACnetItemProperty)uiBacProp.BoundItem;

				if (bacP.Item != null)
				{
					foreach (JALBERIOGridRow row in _rows)
					{
						if (row.BoundItem is IFXBACnetItem)
						{
							initialRowIndx = row.Index;

							if (((IFXBACnetItem)row.BoundItem) == bacP.Item)
							{
								btnOK.Enabled = true;
								_currentRowIndx = row.Index;
								grdFXPoint.CurrentCell = row.Cells[0];
								break;
							}
						}
					}
				}
			}

			// The fallback enables OK even when the chosen row is not an item; btnOK_Click then
			// turns the result into Cancel.
			if (btnOK.Enabled == false)
			{
				btnOK.Enabled = true;
				_currentRowIndx = initialRowIndx;
				grdFXPoint.CurrentCell = _rows[initialRowIndx].Cells[0];
			}
		}

		/// <summary>
		/// Item rows get an image for the item in point mode, or for the object's ObjectId in
		/// object mode, where the row must be an IFXBACnetItemExt. Rows without an item get the
		/// same folder image in both modes.
		/// </summary>
		private Image _retriveImage(JALBERIOGridRow row, bool isSwPoint)
		{
			Image img = null;
			IFXBACnetItem item = row.BoundItem as IFXBACnetItem;

			if (item != null)
			{
				if (isSwPoint)
					img = UIBACnetResManager.RetriveImage((IFXBACnetItem)row.BoundItem);
				else
					img = UIBACnetResManager.RetriveImage(((IFXBACnetItemExt)row.BoundItem).ObjectInfo.ObjectId);
			}
			else
			{
				if (isSwPoint)
					img = UIBACnetResManager.RetriveImage("AppPointsFolder");
				else
					img = UIBACnetResManager.RetriveImage("AppPointsFolder");
			}

			return img;
		}
		#endregion

		#region ITableModel Members

		/// <summary>
		/// Every cell is read-only with the same colours and font; only alignment varies. In both
		/// modes the centred column is the one that GetValue fills with a unit label: column 2 for
		/// points and column 1 for objects.
		/// </summary>
		JALBERIOGridCellStyle ITableModel.GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			JALBERIOGridCellStyle defaultCellStyle = new JALBERIOGridCellStyle();
			DataGridViewContentAlignment defaultAlignment = DataGridViewContentAlignment.MiddleLeft;
			Font defaultFont = new Font("Verdana", 8, FontStyle.Regular);

			defaultCellStyle.Font = defaultFont;
			defaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.ControlText;
			defaultCellStyle.BackColor = System.Drawing.Color.LightGray;
			defaultCellStyle.ForeColor = System.Drawing.Color.Black;
			defaultCellStyle.SelectionBackColor = System.Drawing.Color.RoyalBlue;
			defaultCellStyle.ReadOnly = true;

			switch ((eUIFXPointsColumns)column)
			{
				case eUIFXPointsColumns.Name:
					defaultCellStyle.Alignment = defaultAlignment;
					break;
				case eUIFXPointsColumns.DataType:
					if (!_isSwPoint)
					{
						defaultAlignment = DataGridViewContentAlignment.MiddleCenter;
					}
					defaultCellStyle.Alignment = defaultAlignment;
					break;
				case eUIFXPointsColumns.UoM:
					if (_isSwPoint)
					{
						defaultAlignment = DataGridViewContentAlignment.MiddleCenter;
					}
					defaultCellStyle.Alignment = defaultAlignment;
					break;
				default:
					throw new ApplicationException("Not managed column");
			}

			return defaultCellStyle;
		}

		/// <summary>
		/// Three columns, or two in point mode when _rows[1]'s type is an EnumType. Only that row
		/// is checked, and it must be an IFXBACnetNetworkItem.
		/// </summary>
		int ITableModel.GetColumnCount()
		{
			int count = Enum.GetValues(typeof(eUIFXPointsColumns)).Length;

			if (_isSwPoint && (((IFXBACnetNetworkItem)_rows[1].BoundItem).Type is JALBERIO.Common.Types.EnumType))
			{
				count--;
			}

			return count;
		}

		/// <summary>
		/// Both enums have three members, so the array built from eUIFXPointsColumns' count also
		/// fits the object headers; Enum.Parse turns "0", "1", "2" into the matching enum values.
		/// </summary>
		object ITableModel.GetColumnHeader(int column)
		{
			int count = Enum.GetValues(typeof(eUIFXPointsColumns)).Length;
			string[] headers = new string[count];

			for (int i = 0; i < headers.Length; i++)
			{
				if (_isSwPoint)
					headers[i] = EnumStringConverter.EnumToString(Enum.Parse(typeof(eUIFXPointsColumns), i.ToString()));
				else
					headers[i] = EnumStringConverter.EnumToString(Enum.Parse(typeof(eUIFXObjectsColumns), i.ToString()));
			}

			switch ((eUIFXPointsColumns)column)
			{
				case eUIFXPointsColumns.Name:
					return headers[0];
				case eUIFXPointsColumns.DataType:
					return headers[1];
				case eUIFXPointsColumns.UoM:
					return headers[2];
				default:
					throw new Exception("Not managed column");
			}
		}

		/// <summary>
		/// Widths are fractions of the grid width, rounded by Convert.ToInt32. With the designer
		/// width of 568 in point mode, Name is 568*0.54=306.72 → 307, DataType is 170.4 → 170 and
		/// UoM is 85.2 → 85. With an enum type the UoM column is dropped and DataType widens to
		/// 45%.
		/// </summary>
		int ITableModel.GetColumnWidth(int column)
		{
			int grdWidth = grdFXPoint.Size.Width;

			switch ((eUIFXPointsColumns)column)
			{
				case eUIFXPointsColumns.Name:

					if (_isSwPoint)
					{
						return Convert.ToInt32(grdWidth * 0.54);
					}

					return Convert.ToInt32(grdWidth * 0.44);

				case eUIFXPointsColumns.DataType:

					if (_isSwPoint && (((IFXBACnetNetworkItem)_rows[1].BoundItem).Type is JALBERIO.Common.Types.EnumType))
					{
						return Convert.ToInt32(grdWidth * 0.45);
					}
					else if (_isSwPoint)
					{
						return Convert.ToInt32(grdWidth * 0.30);
					}

					return Convert.ToInt32(grdWidth * 0.15);

				case eUIFXPointsColumns.UoM:

					if (_isSwPoint)
					{
						return Convert.ToInt32(grdWidth * 0.15);
					}

					return Convert.ToInt32(grdWidth * 0.40);

				default:
					throw new Exception("Not managed column");
			}
		}

		ContextMenuStrip ITableModel.GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			return null;
		}

		DataGridViewCell ITableModel.GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			Image img = null;
			DataGridViewCell gridCell = null;
			bool hasChildren = oJALBERIOGridRow.HasChildren;

			switch ((eUIFXPointsColumns)column)
			{
				case eUIFXPointsColumns.Name:
					// In object mode this image comes from the object id.
					img = _retriveImage(oJALBERIOGridRow, _isSwPoint);

					if (_hierarchicalView)
						gridCell = new JALBERIOTreeGridCell(img, 0);
					else
					{
						gridCell = new JALBERIOTextImageCell();
						((JALBERIOTextImageCell)gridCell).SetImage(img);
					}
					return gridCell;

				case eUIFXPointsColumns.DataType:
					return new DataGridViewTextBoxCell();

				// Object-mode leaf rows show the point name next to an image resolved as in point
				// mode, from the IFXBACnetItem itself.
				case eUIFXPointsColumns.UoM:

					if (_isSwPoint || hasChildren)
						return new DataGridViewTextBoxCell();
					else
					{
						img = _retriveImage(oJALBERIOGridRow, true);
						gridCell = new JALBERIOTextImageCell();
						((JALBERIOTextImageCell)gridCell).SetImage(img);
						return gridCell;
					}
				default:
					throw new ApplicationException("Not managed column");
			}
		}

		string ITableModel.GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			return null;
		}

		/// <summary>
		/// Rows not bound to an IFXBACnetNetworkItem show their ToString() in the Name column and
		/// empty text elsewhere. "#" marks a value with no unit: an object whose info is neither
		/// IFXAIObjectInfo nor IFXAOObjectInfo, or a point whose type is not an INumericType. Unit
		/// labels are taken from the entry for the form's measure system.
		/// </summary>
		object ITableModel.GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			string retVal = string.Empty;
			IFXBACnetNetworkItem iBacNetItem = oJALBERIOGridRow.BoundItem as IFXBACnetNetworkItem;

			switch ((eUIFXPointsColumns)column)
			{
				case eUIFXPointsColumns.Name:
					retVal = oJALBERIOGridRow.BoundItem.ToString();

					if (iBacNetItem != null)
					{
						if (_isSwPoint)
							retVal = ((IFXBACnetItem)iBacNetItem).Name;
						else
							retVal = ((IFXBACnetItemExt)oJALBERIOGridRow.BoundItem).ObjectInfo.CompleteName;
					}
					return retVal;

				case eUIFXPointsColumns.DataType:

					if (iBacNetItem != null)
					{
						if (_isSwPoint)
							retVal = iBacNetItem.Type.ToString();
						else
						{
							retVal = "#";
							IFXObjectInfo objInfo = ((IFXBACnetItemExt)iBacNetItem).ObjectInfo;

							if (objInfo is IFXAIObjectInfo)
								retVal = ((IFXAIObjectInfo)objInfo).UnitType.UnitsOfMeasures[(eMeasureSystem)_measureSystem].Unit.Label;
							else if (objInfo is IFXAOObjectInfo)
								retVal = ((IFXAOObjectInfo)objInfo).UnitType.UnitsOfMeasures[(eMeasureSystem)_measureSystem].Unit.Label;
						}
					}
					return retVal;

				case eUIFXPointsColumns.UoM:

					if (iBacNetItem != null)
					{
						if (_isSwPoint)
						{
							retVal = "#";

							if (iBacNetItem.Type is JALBERIO.Common.Types.INumericType)
							{
								JALBERIO.Common.Types.INumericType nType = (JALBERIO.Common.Types.INumericType)iBacNetItem.Type;
								return nType.UnitsOfMeasures[(eMeasureSystem)_measureSystem].Unit.Label;
							}
						}
						else
							retVal = ((IFXBACnetItem)iBacNetItem).Name;
					}
					return retVal;

				default:
					throw new ApplicationException("Not managed column");
			}
		}

		void ITableModel.RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
		{
		}
		#endregion

		#region Private variables
		private System.ComponentModel.IContainer components = null;
		#endregion
	}
}
