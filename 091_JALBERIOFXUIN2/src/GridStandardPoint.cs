/*
 * Shows a fixed nine-column list of points and passes the user's edits to a Controller, which owns
 * the profile and applies every change to the rows. The constructor does nothing, so
 * InitializeComponent must be called to build the columns, the three context menus and the event
 * wiring, and Controller must be set before any handler or property runs. When the editor opens,
 * it gets a key filter and a text filter for the short name, long name and address columns. When
 * an edit ends, the value is committed to the cell and the matching Controller update is called.
 * Right-clicking one of those three headers opens a menu that clears that column through the
 * Controller.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.FX.Profiles.N2;
using JALBERIO.Common.Network.N2;

namespace JALBERIO.FX.UI.N2
{
	public class GridStandardPoint: System.Windows.Forms.DataGridView
	{
		/// <summary>
		/// Declare variable
		/// </summary>
		private Controller						_controller;
		private System.Windows.Forms.ContextMenuStrip contextMenuStripShortName;
		private System.Windows.Forms.ContextMenuStrip contextMenuStripLongName;
		private System.Windows.Forms.ContextMenuStrip contextMenuStripNumber;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemShortName;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemLongName;
		private System.Windows.Forms.DataGridViewTextBoxColumn _colPointName;
		private System.Windows.Forms.DataGridViewTextBoxColumn _colTypeList;
		private System.Windows.Forms.DataGridViewTextBoxColumn _colUnit;
		private System.Windows.Forms.DataGridViewTextBoxColumn _colPermanentStorage;
		private System.Windows.Forms.DataGridViewTextBoxColumn _colOnTheNetwork;
		private System.Windows.Forms.DataGridViewTextBoxColumn _colShortName;
		private System.Windows.Forms.DataGridViewTextBoxColumn _colLongName;
		private System.Windows.Forms.DataGridViewTextBoxColumn _colRegion;
		private System.Windows.Forms.DataGridViewTextBoxColumn _colNumber;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemNumber;
		/// <summary>
		/// Characters accepted in short and long name cells: ASCII digits, ASCII letters, dot and
		/// underscore.
		/// </summary>
		private string VALID_CHAR = "1234567890ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz._";
		/// <summary>
		/// Holds only backspace, so deleting still works while the key filters reject every other
		/// character.
		/// </summary>
		private string SYSTEM_CHAR = "\b";


		/// <summary>
		/// Header of GridStandardPoint
		/// </summary>
		public enum eColumnType
		{
			/// <summary>
			/// Each value equals the column's position in the AddRange call in InitializeComponent,
			/// so casts to int index Cells directly; Index keeps this order even when users drag
			/// columns to a new display position.
			/// </summary>
			Name					= 0,
			Type					= 1,
			Unit					= 2,
			PermanentStorage		= 3,
			OnTheNetwork			= 4,
			ShortName				= 5,
			LongName				= 6,
			Region					= 7,
			Number					= 8
		};
		/// <summary>
		/// Declare properties
		/// </summary>
		public JALBERIO.Common.Network.N2.IN2FXProfile Profile
		{
			get
			{
				// Reads through _controller, so this throws if Controller has not been set.
				return _controller.Profile;
			}
		}
		public string DeviceName
		{
			get
			{
				return _controller.DeviceName;
			}
		}

		/// <summary>
		/// Initialize
		/// </summary>
		/// 
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Builds no columns; call InitializeComponent afterwards.
		/// </summary>
		public GridStandardPoint() {}

		/// <summary>
		/// Controller
		/// </summary>
		public Controller Controller
		{
			get
			{
				return _controller;
			}
			set
			{
				_controller = value;
			}
		}
		/// <summary>
		/// Dispose
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// components owns the three context menus created in InitializeComponent.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Initialize Component
		/// </summary>
		public void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			this.contextMenuStripShortName = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.toolStripMenuItemShortName = new System.Windows.Forms.ToolStripMenuItem();
			this.contextMenuStripLongName = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.toolStripMenuItemLongName = new System.Windows.Forms.ToolStripMenuItem();
			this.contextMenuStripNumber = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.toolStripMenuItemNumber = new System.Windows.Forms.ToolStripMenuItem();
			this._colPointName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._colTypeList = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._colUnit = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._colPermanentStorage = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._colOnTheNetwork = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._colShortName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._colLongName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._colRegion = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this._colNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.contextMenuStripShortName.SuspendLayout();
			this.contextMenuStripLongName.SuspendLayout();
			this.contextMenuStripNumber.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// contextMenuStripShortName
			// 
			this.contextMenuStripShortName.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {this.toolStripMenuItemShortName});
			this.contextMenuStripShortName.Name = "contextMenuStripShortName";
			this.contextMenuStripShortName.Size = new System.Drawing.Size(147, 26);
			this.contextMenuStripShortName.Text = "Clear column";
			this.contextMenuStripShortName.Click += new System.EventHandler(this.OnClearColumn);
			// 
			// toolStripMenuItemShortName
			// 
			this.toolStripMenuItemShortName.Name = "toolStripMenuItemShortName";
			this.toolStripMenuItemShortName.Size = new System.Drawing.Size(146, 22);
			this.toolStripMenuItemShortName.Text = "Clear column";
			// 
			// contextMenuStripLongName
			// 
			this.contextMenuStripLongName.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {this.toolStripMenuItemLongName});
			this.contextMenuStripLongName.Name = "contextMenuStripLongName";
			this.contextMenuStripLongName.Size = new System.Drawing.Size(147, 26);
			this.contextMenuStripLongName.Text = "Clear column";
			this.contextMenuStripLongName.Click += new System.EventHandler(this.OnClearColumn);
			// 
			// toolStripMenuItemLongName
			// 
			this.toolStripMenuItemLongName.Name = "toolStripMenuItemLongName";
			this.toolStripMenuItemLongName.Size = new System.Drawing.Size(146, 22);
			this.toolStripMenuItemLongName.Text = "Clear column";
			// 
			// contextMenuStripNumber
			// 
			this.contextMenuStripNumber.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {this.toolStripMenuItemNumber});
			this.contextMenuStripNumber.Name = "contextMenuStripNumber";
			this.contextMenuStripNumber.Size = new System.Drawing.Size(147, 26);
			this.contextMenuStripNumber.Text = "Clear column";
			this.contextMenuStripNumber.Click += new System.EventHandler(this.OnClearColumn);
			// 
			// toolStripMenuItemNumber
			// 
			this.toolStripMenuItemNumber.Name = "toolStripMenuItemNumber";
			this.toolStripMenuItemNumber.Size = new System.Drawing.Size(146, 22);
			this.toolStripMenuItemNumber.Text = "Clear column";
			// 
			// _colPointName
			// 
			this._colPointName.HeaderText = "Point Name";
			this._colPointName.Name = "_colPointName";
			this._colPointName.ReadOnly = true;
			this._colPointName.Width = 175;
			// 
			// _colTypeList
			// 
			this._colTypeList.HeaderText = "Data Type";
			this._colTypeList.Name = "_colTypeList";
			this._colTypeList.ReadOnly = true;
			this._colTypeList.Visible = false;
			this._colTypeList.Width = 125;
			// 
			// _colUnit
			// 
			this._colUnit.HeaderText = "Unit of Measure";
			this._colUnit.Name = "_colUnit";
			this._colUnit.ReadOnly = true;
			this._colUnit.Width = 50;
			// 
			// _colPermanentStorage
			// 
			this._colPermanentStorage.HeaderText = "Permanent Storage";
			this._colPermanentStorage.Name = "_colPermanentStorage";
			this._colPermanentStorage.ReadOnly = true;
			this._colPermanentStorage.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this._colPermanentStorage.Width = 70;
			// 
			// _colOnTheNetwork
			// 
			this._colOnTheNetwork.HeaderText = "On The Network";
			this._colOnTheNetwork.Name = "_colOnTheNetwork";
			this._colOnTheNetwork.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this._colOnTheNetwork.Width = 70;
			// 
			// _colShortName
			// 
			this._colShortName.HeaderText = "Short Name";
			this._colShortName.MaxInputLength = 8;
			this._colShortName.Name = "_colShortName";
			this._colShortName.Width = 75;
			// 
			// _colLongName
			// 
			this._colLongName.HeaderText = "Long Name";
			this._colLongName.MaxInputLength = 24;
			this._colLongName.Name = "_colLongName";
			// 
			// _colRegion
			// 
			this._colRegion.HeaderText = "Point Type";
			this._colRegion.Name = "_colRegion";
			this._colRegion.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this._colRegion.Width = 70;
			// 
			// _colNumber
			// 
			this._colNumber.HeaderText = "Point Address";
			this._colNumber.MaxInputLength = 3;
			this._colNumber.Name = "_colNumber";
			this._colNumber.Width = 60;
			// 
			// dataGridStandardPoint
			// 
			this.AllowUserToAddRows = false;
			this.AllowUserToDeleteRows = false;
			this.AllowUserToOrderColumns = true;
			this.AllowUserToResizeRows = false;
			this.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
			this.BackgroundColor = System.Drawing.SystemColors.Window;
			this.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised;
			this.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable;
			dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
			dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
			dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
			this.ColumnHeadersHeight = 38;
			this.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
			this.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {this._colPointName, this._colTypeList, this._colUnit, this._colPermanentStorage, this._colOnTheNetwork, this._colShortName, this._colLongName, this._colRegion, this._colNumber});
			this.GridColor = System.Drawing.SystemColors.Window;
			this.Location = new System.Drawing.Point(6, 6);
			this.MultiSelect = false;
			this.Name = "dataGridStandardPoint";
			this.RowHeadersVisible = false;
			this.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
			this.Size = new System.Drawing.Size(765, 355);
			this.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.OnClickHeader);
			this.SortCompare += new System.Windows.Forms.DataGridViewSortCompareEventHandler(this.OnSortCompare);
			this.CellContentDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnCellClick);
			this.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnCellEnd);
			this.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.OnDataError);
			this.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.OnEditingControlShowing);
			this.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnCellClick);
			this.contextMenuStripShortName.ResumeLayout(false);
			this.contextMenuStripLongName.ResumeLayout(false);
			this.contextMenuStripNumber.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Compare rows by point type, then by point address
		/// </summary>
		/// <param name="sender">Instance qui lève l'événement</param>
		/// <param name="e">Informations sur l'événement</param>
		private void OnSortCompare(object sender, System.Windows.Forms.DataGridViewSortCompareEventArgs e)
		{
			DataGridView		gridView = (DataGridView)sender;
			string				stringNumber1, stringNumber2;

			// Sorting on either point type or point address uses the same two-level order; for
			// other columns e.Handled stays false and the grid's default comparison runs.
			if (gridView.SortedColumn.Index == System.Convert.ToInt32(eColumnType.Region)
				|| gridView.SortedColumn.Index == System.Convert.ToInt32(eColumnType.Number))
			{
				e.SortResult = string.Compare(Rows[e.RowIndex1].Cells[System.Convert.ToInt32(eColumnType.Region)].Value.ToString(), Rows[e.RowIndex2].Cells[System.Convert.ToInt32(eColumnType.Region)].Value.ToString());

				if (e.SortResult == 0)
				{
					stringNumber1 = Rows[e.RowIndex1].Cells[System.Convert.ToInt32(eColumnType.Number)].Value.ToString();
					stringNumber2 = Rows[e.RowIndex2].Cells[System.Convert.ToInt32(eColumnType.Number)].Value.ToString();
					// An empty address is compared as 65535, so it sorts after every real address:
					// with the same type, "12" versus "" compares 12 with 65535 and gives -1.
					e.SortResult = decimal.Compare(System.Convert.ToDecimal(stringNumber1 == "" ? System.Convert.ToString(UInt16.MaxValue) : stringNumber1), System.Convert.ToDecimal(stringNumber2 == "" ? System.Convert.ToString(UInt16.MaxValue) : stringNumber2));
				}
				e.Handled = true;
			}
		}

		/// <summary>
		/// Monitor click event to detect access display on network
		/// </summary>
		/// <param name="sender">Instance which live the event</param>
		/// <param name="e">Informations on the event</param>
		private void OnCellClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			DataGridViewRowN2Point dataGridRow;

			// RowIndex -1 is the header row and is skipped. This handler is bound to both content
			// click and content double click, so a double click runs it twice.
			if (e.ColumnIndex == System.Convert.ToInt32(eColumnType.OnTheNetwork)
				&& e.RowIndex != -1)
			{
				dataGridRow = (DataGridViewRowN2Point)Rows[e.RowIndex];
				// Copies the value still being edited into the cell first, so the Controller
				// receives the new state and not the previous one.
				dataGridRow.Cells[e.ColumnIndex].Value = (bool)dataGridRow.Cells[e.ColumnIndex].EditedFormattedValue;
				_controller.EnablePoint(dataGridRow, (bool)dataGridRow.Cells[e.ColumnIndex].Value);
			}
		}

		/// <summary>
		/// Monitor to open Editor
		/// </summary>
		/// <param name="sender">Instance wich live the event</param>
		/// <param name="e">Informations on the event</param>
		private void OnEditingControlShowing(object sender, System.Windows.Forms.DataGridViewEditingControlShowingEventArgs e)
		{
			DataGridView                gridView = (DataGridView)sender;

			// The grid can reuse one editing control for many cells, so handlers are removed
			// before being added. This keeps them from piling up and leaves cells in other columns
			// unfiltered. Removing a handler that was never attached does nothing.
			e.Control.KeyPress -= new KeyPressEventHandler(OnKeyPress);
			e.Control.TextChanged -= new System.EventHandler(OnTextChange);

			if (gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.ShortName)
				|| gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.LongName)
				|| gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.Number))
			{
				e.Control.KeyPress += new KeyPressEventHandler(OnKeyPress);
				e.Control.TextChanged += new System.EventHandler(OnTextChange);
			}
		}

		/// <summary>
		/// Monitor keypress event
		/// </summary>
		/// <param name="sender">Instance which live the event</param>
		/// <param name="e">Informations on the event</param>
		private void OnKeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			DataGridViewTextBoxEditingControl control = (DataGridViewTextBoxEditingControl)sender;
			if (control != null)
			{
				DataGridView	gridView = control.EditingControlDataGridView;
				if (gridView != null)
				{
					if (gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.ShortName)
						|| gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.LongName))
					{
						// Rejects a key by turning it into '\0' and marking it handled, so the
						// text box never inserts it.
						if (!(VALID_CHAR.Contains(System.Convert.ToString(e.KeyChar)) || SYSTEM_CHAR.Contains(System.Convert.ToString(e.KeyChar))))
						{
							e.KeyChar = '\0';
							e.Handled = true;
						}
					}
					if (gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.Number))
					{
						// Char.IsDigit accepts any Unicode decimal digit, not only 0-9.
						if (!(Char.IsDigit(e.KeyChar) || SYSTEM_CHAR.Contains(System.Convert.ToString(e.KeyChar))))
						{
							e.KeyChar = '\0';
							e.Handled = true;
						}
					}
				}
			}
		}

		/// <summary>
		/// Monitor text changed event
		/// </summary>
		/// <param name="sender">Instance which live the event</param>
		/// <param name="e">Informations on the event</param>
		private void OnTextChange(object sender, System.EventArgs e)
		{
			DataGridViewTextBoxEditingControl control = (DataGridViewTextBoxEditingControl)sender;
			if (control != null)
			{
				DataGridView	gridView = control.EditingControlDataGridView;
				if (gridView != null)
				{
					if (gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.ShortName)
						|| gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.LongName)
						|| gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.Number))
					{
						// Pasted text does not pass through OnKeyPress, so the whole text is
						// filtered again here.
						String	str = control.Text;
						String	strResult = "";

						if (gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.ShortName)
							|| gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.LongName))
						{
							if (str.Length > 0)
							{
								// Drops only the first character when it is not a letter. Setting
								// control.Text below raises TextChanged again whenever the text
								// changed, so this repeats until the text settles: "_9ab-c"
								// becomes "9abc" and then "abc".
								if (!Char.IsLetter(System.Convert.ToChar(str.Substring(0, 1))))
								{
									str = str.Substring(1);
								}
							}
						}

						for (int index = 0; index < str.Length; index++)
						{
							// The address column keeps only digits, so "a1b2" becomes "12"; name
							// columns keep only VALID_CHAR characters.
							if (gridView.CurrentCell.ColumnIndex == System.Convert.ToInt32(eColumnType.Number))
							{
								if (Char.IsDigit(System.Convert.ToChar(str.Substring(index, 1))))
								{
									strResult += str.Substring(index, 1);
								}
							}
							else
							{
								if (VALID_CHAR.Contains(System.Convert.ToString(str.Substring(index, 1))))
								{
									strResult += str.Substring(index, 1);
								}
							}
						}
						control.Text = strResult;
					}
				}
			}
		}

		/// <summary>
		/// Monitor edition cell end
		/// </summary>
		/// <param name="sender">Instance which live the event</param>
		/// <param name="e">Informations on the event</param>
		private void OnCellEnd(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			DataGridViewRowN2Point	dataGridRow;
			string					stringRegion;
			N2Region				dataRegion;
			string					stringNumber;

			if (e.ColumnIndex == System.Convert.ToInt32(eColumnType.ShortName)
				|| e.ColumnIndex == System.Convert.ToInt32(eColumnType.LongName)
				|| e.ColumnIndex == System.Convert.ToInt32(eColumnType.Region)
				|| e.ColumnIndex == System.Convert.ToInt32(eColumnType.Number))
			{
				dataGridRow = (DataGridViewRowN2Point)Rows[e.RowIndex];
				// Commits the edited value to the cell before the Controller reads it.
				dataGridRow.Cells[e.ColumnIndex].Value = dataGridRow.Cells[e.ColumnIndex].EditedFormattedValue;
				if (e.ColumnIndex == System.Convert.ToInt32(eColumnType.ShortName))
				{
					_controller.UpdateShortName(dataGridRow, (string)dataGridRow.Cells[e.ColumnIndex].Value);
				}
				else if (e.ColumnIndex == System.Convert.ToInt32(eColumnType.LongName))
				{
					_controller.UpdateLongName(dataGridRow, (string)dataGridRow.Cells[e.ColumnIndex].Value);
				}
				else if (e.ColumnIndex == System.Convert.ToInt32(eColumnType.Region))
				{
					stringRegion = (string)dataGridRow.Cells[e.ColumnIndex].Value;
					// The Region column holds a region name, which the profile turns into a region
					// object whose Index is passed on.
					dataRegion = (N2Region)Profile.GetN2Region(stringRegion);
					// Reads the address from the next column; this relies on Number directly
					// following Region in eColumnType.
					stringNumber = System.Convert.ToString(dataGridRow.Cells[e.ColumnIndex + 1].Value);
					if (stringNumber == "")
					{
						// An empty address is passed as 65535 here, but as 0 in the address branch
						// below.
						_controller.UpdateRegion(dataGridRow, dataRegion.Index, UInt16.MaxValue);
					}
					else
					{
						_controller.UpdateRegion(dataGridRow, dataRegion.Index, System.Convert.ToUInt16(stringNumber));
					}
				}
				else
				{
					stringRegion = (string)dataGridRow.Cells[e.ColumnIndex - 1].Value;
					stringNumber = System.Convert.ToString(dataGridRow.Cells[e.ColumnIndex].Value);
					if (stringNumber == "")
					{
						_controller.UpdateNumber(dataGridRow, 0);
					}
					else
					{
						// MaxInputLength on the address column is 3, so the digit-only text is at
						// most 999 and fits UInt16.
						_controller.UpdateNumber(dataGridRow, System.Convert.ToUInt16(stringNumber));
					}
				}
			}

		}

		/// <summary>
		/// Clear all column
		/// </summary>
		public void ClearAllColumn()
		{
			// The grid stays hidden while the Controller clears long names, short names and
			// addresses in that order, and is shown again at the end.
			this.Hide();
			this.Controller.ClearLongName();
			this.Controller.ClearShortName();
			this.Controller.ClearNumber();
			this.Show();
		}

		/// <summary>
		/// Recalculate all point number
		/// </summary>
		public void RecalculateNumber()
		{
			this.Hide();
			// The grid stays hidden while the Controller recalculates every address.
			this.Controller.RecalculateNumber();
			this.Show();
		}

		/// <summary>
		/// Clear choosen column
		/// </summary>
		/// <param name="sender">Instance which live the event</param>
		/// <param name="e">Informations on the event</param>
		private void OnClearColumn(object sender, System.EventArgs e)
		{
			this.Hide();
			// All three menus share this handler, and the menu that is currently open shows which
			// column's header was right-clicked.
			if (contextMenuStripShortName.Visible)
			{
				_controller.ClearShortName();
			}
			if (contextMenuStripLongName.Visible)
			{
				_controller.ClearLongName();
			}
			if (contextMenuStripNumber.Visible)
			{
				_controller.ClearNumber();
			}
			this.Show();
		}

		/// <summary>
		/// Test profile validity
		/// </summary>
		public bool IsValidProfile()
		{
			// Delegates fully to the Controller.
			return _controller.IsValidProfile();
		}

		/// <summary>
		/// Clic sur l'entête des colonnes
		/// </summary>
		/// <param name="sender">Instance qui lève l'événement</param>
		/// <param name="e">Informations sur l'événement</param>
		private void OnClickHeader(object sender, System.Windows.Forms.DataGridViewCellMouseEventArgs e)
		{
			DataGridView		gridView = (DataGridView)sender;
			// Header index maps straight to eColumnType because Index follows AddRange order, not
			// display order.
			eColumnType         columnType = (eColumnType)e.ColumnIndex;

			// Only right clicks on the short name, long name and address headers open a menu;
			// other columns and buttons do nothing here.
			if (e.Button == MouseButtons.Right)
			{
				switch (columnType)
				{
					case eColumnType.ShortName:
						contextMenuStripShortName.Show(Cursor.Position);
						break;

					case eColumnType.LongName:
						contextMenuStripLongName.Show(Cursor.Position);
						break;

					case eColumnType.Number:
						contextMenuStripNumber.Show(Cursor.Position);
						break;

					default:
						break;
				}
			}
		}

		/// <summary>
		/// Error occur
		/// </summary>
		/// <param name="sender">Instance wich live the event</param>
		/// <param name="e">Informations on the event</param>
		private void OnDataError(object sender, System.Windows.Forms.DataGridViewDataErrorEventArgs e)
		{
			// Because a handler is attached to DataError, the grid does not show its default error
			// dialog, and conversion errors are dropped here.
			try
			{

			}
			catch
			{
			}
		}
  }
}
