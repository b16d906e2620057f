/*
 * Shows every P2P binding of the injected manager as a row of a read-only grid with its diagnostic
 * state, and exports the same bindings to a semicolon-separated file. The constructor builds the
 * controls, applies localized texts and creates the columns, but rows are only filled when Show is
 * called, and Show rebuilds them from the manager's Bindings each time. Clicking a cell clears any
 * highlighting and raises SelectedBinding with that row's binding, while HighlightInfo works the
 * other way, painting rows whose binding equals a given one in light gray. Every close request
 * passes through FormClosing, which asks the user to confirm and cancels the close unless the
 * answer is Yes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using JALBERIO.FXCommProBacNet.Engine.P2P;
using JALBERIO.CommPro.UI;
using System.IO;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
	/// <summary>
	/// Diagnostics Form
	/// </summary>
	class FrmDiagnostics : Form
	{
		/// <summary>
		/// Source of the bindings for both the grid and the export, and of the client controller
		/// name and MAC address written on every exported line; set once in the constructor.
		/// </summary>
		private IP2PManager _p2pManager;

		/// <summary>
		/// Backing delegate for SelectedBinding; it stays null while nobody is subscribed, which is
		/// why the click handler checks it before invoking.
		/// </summary>
		private SelectedBindingHandler _selectedBindingHandler;

		private System.ComponentModel.IContainer components;

		private Bar menuBar;
		private ButtonItem menuFile;

		private ButtonItem menuItemExit;
		private ButtonItem menuItemExport;

        private DataGridView diagnosticsGrid;

		/// <summary>
		/// Constructor
		/// </summary>
		public FrmDiagnostics(IP2PManager p2pManager)
		{
			// Must run first, because _Init and _InitGrid set texts and properties on the menu
			// items and grid created here and would hit null references otherwise.
			InitializeComponent();
			_p2pManager =  p2pManager;
			// _Init never reads the manager, so the grid stays empty until Show fills it.
			_Init();
		}

		/// <summary>
		/// Hides Form.Show with new rather than overriding it, so the refresh only happens when
		/// called through a FrmDiagnostics reference; a call through a Form variable shows stale
		/// rows.
		/// </summary>
		public new void Show()
		{
			_ShowDiagnostics();
			base.Show();
		}

		/// <summary>
		/// Explicit accessors route subscriptions to the private delegate, which the click handler
		/// invokes directly.
		/// </summary>
		internal event SelectedBindingHandler SelectedBinding
		{
			add
			{
				this._selectedBindingHandler += value;
			}
			remove
			{
				this._selectedBindingHandler -= value;
			}
		}

		/// <summary>
		/// Clears selection and every row background first, then paints each row whose binding
		/// Equals the given one; several matching rows all turn gray, and a null binding leaves
		/// everything cleared and nothing highlighted.
		/// </summary>
		internal void HighlightInfo(IP2PBinding binding)
		{
			_DeselectGrid();
			foreach (DataGridViewRow row in this.diagnosticsGrid.Rows)
			{
				// Rows not created as DiagnosticBindingRow yield null here and are skipped.
				DiagnosticBindingRow diagnostic = row as DiagnosticBindingRow;
				if (diagnostic != null && binding != null && diagnostic.Binding.Equals(binding))
				{
					diagnostic.DefaultCellStyle.BackColor = Color.LightGray;
				}
			}
		}

		/// <summary>
		/// Initialize
		/// </summary>
		private void _Init()
		{
			//Get resource manager
			var mgr = BACnetResourcesManager.Instance();

			this.Text = mgr.GetTextFromKey(eLocalization.KEY_FRM_DIAGNOSTICS_TITLE);
			// Builds the window icon from the handle of the Diagnostics bitmap resource.
			Icon = System.Drawing.Icon.FromHandle(Properties.Resources.Diagnostics.GetHicon());
			StartPosition = FormStartPosition.CenterScreen;
			// Subscribed here so that the menu Exit item, the title bar close button and any other
			// Close call all pass through the confirmation prompt.
			FormClosing += FrmDiagnostics_FormClosing;

			// Menu
			menuFile.Text = mgr.GetTextFromKey(eLocalization.KEY_MENU_FILE);
			menuItemExport.Text = mgr.GetTextFromKey(eLocalization.KEY_MENU_ITEM_EXPORT);
			menuItemExit.Text = mgr.GetTextFromKey(eLocalization.KEY_MENU_ITEM_CLOSE);

			// Runs after the menu texts are set; the grid gets its columns and click handler here.
			_InitGrid();
		}

		/// <summary>
		/// Initializes the grid.
		/// </summary>
		private void _InitGrid()
		{
			// Prevents the blank new-row line, so rows come only from _ShowDiagnostics.
			this.diagnosticsGrid.AllowUserToAddRows = false;
			this.diagnosticsGrid.AllowUserToOrderColumns = true;
			this.diagnosticsGrid.AllowUserToResizeRows = false;
			this.diagnosticsGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
			this.diagnosticsGrid.BackgroundColor = Color.White;
			this.diagnosticsGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.diagnosticsGrid.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised;
			this.diagnosticsGrid.CellBorderStyle = DataGridViewCellBorderStyle.Single;
			// No docking; the grid is positioned and resized by the Anchor set in
			// InitializeComponent.
			this.diagnosticsGrid.Dock = DockStyle.None;
			this.diagnosticsGrid.EnableHeadersVisualStyles = true;
			this.diagnosticsGrid.GridColor = SystemColors.ActiveBorder;
			this.diagnosticsGrid.MultiSelect = true;
			this.diagnosticsGrid.ReadOnly = true;
			this.diagnosticsGrid.RowHeadersVisible = false;
			this.diagnosticsGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			this.diagnosticsGrid.EditMode = DataGridViewEditMode.EditProgrammatically;
			// This later assignment replaces the ActiveBorder color set above, so grid lines are
			// drawn dark gray.
			this.diagnosticsGrid.GridColor = Color.DarkGray;
			_CreateColumns();
			
			// Cell clicks drive the SelectedBinding event.
			this.diagnosticsGrid.CellClick += diagnosticsGrid_CellClick;
		}

		/// <summary>
		/// Adds eleven text columns and configures each by the index it was just added at, so
		/// indices 0 to 10 follow the add order and inserting a column means shifting every later
		/// index. All have FillWeight 2.0 under Fill mode, so they share the width equally, about
		/// 976 / 11 ≈ 88 pixels each at the designer size. Automatic sort mode lets a header click
		/// sort the rows by that column's cell text.
		/// </summary>
		private void _CreateColumns()
		{
			var mgr = BACnetResourcesManager.Instance();
			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[0].Name = "ClientDevice";
			this.diagnosticsGrid.Columns[0].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_GRID_CLIENT_DEVICE);
			this.diagnosticsGrid.Columns[0].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[0].Frozen = false;
			this.diagnosticsGrid.Columns[0].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[0].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[0].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[0].ReadOnly = true;

			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[1].Name = "ClientObject";
			this.diagnosticsGrid.Columns[1].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_GRID_CLIENT_OBJECT);
			this.diagnosticsGrid.Columns[1].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[1].Frozen = false;
			this.diagnosticsGrid.Columns[1].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[1].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[1].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[1].ReadOnly = true;

			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[2].Name = "ServerDevice";
			this.diagnosticsGrid.Columns[2].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_GRID_SERVER_DEVICE);
			this.diagnosticsGrid.Columns[2].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[2].Frozen = false;
			this.diagnosticsGrid.Columns[2].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[2].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[2].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[2].ReadOnly = true;

			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[3].Name = "ServerObject";
			this.diagnosticsGrid.Columns[3].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_GRID_SERVER_OBJECT);
			this.diagnosticsGrid.Columns[3].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[3].Frozen = false;
			this.diagnosticsGrid.Columns[3].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[3].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[3].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[3].ReadOnly = true;

			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[4].Name = "CurrentState";
			this.diagnosticsGrid.Columns[4].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_DIAGNOSTICS_CURRENT_STATE);
			this.diagnosticsGrid.Columns[4].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[4].Frozen = false;
			this.diagnosticsGrid.Columns[4].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[4].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[4].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[4].ReadOnly = true;

			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[5].Name = "CurrentSubState";
			this.diagnosticsGrid.Columns[5].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_DIAGNOSTICS_CURRENT_SUB_STATE);
			this.diagnosticsGrid.Columns[5].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[5].Frozen = false;
			this.diagnosticsGrid.Columns[5].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[5].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[5].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[5].ReadOnly = true;

			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[6].Name = "LastFailureTime";
			this.diagnosticsGrid.Columns[6].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_DIAGNOSTICS_LAST_FAILURE_TIME);
			this.diagnosticsGrid.Columns[6].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[6].Frozen = false;
			this.diagnosticsGrid.Columns[6].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[6].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[6].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[6].ReadOnly = true;

			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[7].Name = "LastErrorType";
			this.diagnosticsGrid.Columns[7].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_DIAGNOSTICS_LAST_ERROR_TYPE);
			this.diagnosticsGrid.Columns[7].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[7].Frozen = false;
			this.diagnosticsGrid.Columns[7].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[7].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[7].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[7].ReadOnly = true;

			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[8].Name = "LastErrorClass";
			this.diagnosticsGrid.Columns[8].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_DIAGNOSTICS_LAST_ERROR_CLASS);
			this.diagnosticsGrid.Columns[8].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[8].Frozen = false;
			this.diagnosticsGrid.Columns[8].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[8].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[8].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[8].ReadOnly = true;

			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[9].Name = "LastErrorCode";
			this.diagnosticsGrid.Columns[9].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_DIAGNOSTICS_LAST_ERROR_CODE);
			this.diagnosticsGrid.Columns[9].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[9].Frozen = false;
			this.diagnosticsGrid.Columns[9].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[9].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[9].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[9].ReadOnly = true;

			this.diagnosticsGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
			this.diagnosticsGrid.Columns[10].Name = "NumberOfFailures";
			this.diagnosticsGrid.Columns[10].HeaderText = mgr.GetTextFromKey(eLocalization.KEY_DIAGNOSTICS_NUMBER_OF_FAILURES);
			this.diagnosticsGrid.Columns[10].FillWeight = 2.0f;
			this.diagnosticsGrid.Columns[10].Frozen = false;
			this.diagnosticsGrid.Columns[10].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[10].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.diagnosticsGrid.Columns[10].SortMode = DataGridViewColumnSortMode.Automatic;
			this.diagnosticsGrid.Columns[10].ReadOnly = true;
		}

		private void _ShowDiagnostics()
		{
			// Clearing first keeps repeated Show calls from duplicating rows and also drops any
			// highlight or selection from a previous showing.
			this.diagnosticsGrid.Rows.Clear();
			foreach (IP2PBinding binding in _p2pManager.Bindings)
			{
				// One row per binding, in the order the manager enumerates them.
				var row = new DiagnosticBindingRow(binding);
				this.diagnosticsGrid.Rows.Add(row);
			}
		}

		/// <summary>
		/// True only when the user answers Yes; No or closing the message box without answering
		/// keeps the form open.
		/// </summary>
		private bool _CanClose()
		{
			var mgr = BACnetResourcesManager.Instance();
			var msg = mgr.GetTextFromKey(eLocalization.KEY_ARE_YOU_SURE);
			var title = mgr.GetTextFromKey(eLocalization.KEY_ARE_YOU_SURE_TITLE);
			if (MessageBox.Show(msg, title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
			{
				return true;
			}
			else
			{
				return false;
			}
		}

		private void _DeselectGrid()
		{
			// Clears the selection row by row before the background colors are reset.
			foreach (DataGridViewRow row in this.diagnosticsGrid.SelectedRows)
			{ 
				row.Selected = false;
			}
			_DehighlightGrid();
		}

		/// <summary>
		/// Resets every row to white, not only highlighted ones, so any custom row color is lost.
		/// </summary>
		private void _DehighlightGrid()
		{
			foreach (DataGridViewRow row in this.diagnosticsGrid.Rows)
			{
				row.DefaultCellStyle.BackColor = Color.White;
			}

		}

		/// <summary>
		/// Lets the user pick a target file and writes a header line, a blank line, then one line
		/// per binding; cancelling the dialog writes nothing. FileMode.Create overwrites an
		/// existing file. Each field ends with a semicolon, so every line carries a trailing
		/// separator, and the header names are fixed English text rather than localized ones.
		/// </summary>
		private void _ExportDiagnostics()
		{
			SaveFileDialog saveFileDialog = new SaveFileDialog();
			// The dialog only offers files with the .csv extension.
			saveFileDialog.Filter = "Diagnostics File|*.csv";
			saveFileDialog.RestoreDirectory = true;

			if (saveFileDialog.ShowDialog() == DialogResult.OK)
			{
				using (FileStream fs = new FileStream(saveFileDialog.FileName, FileMode.Create))
				{
					// Write to file using StreamWriter class
					TextWriter tw = new StreamWriter(fs);
					string headers = string.Empty;
					headers += "Client Device Name [MAC Address];";
					headers += "Client Object Name [Object Instance];";
					headers += "Server Device Name [MAC Address];";
					headers += "Server Object Name [Object Instance];";
					headers += "P2P Direction;";
					headers += "Priority;";
					headers += "Current State;";
					headers += "Current SubState;";
					headers += "Last Time Failure;";
					headers += "Last Error Type;";
					headers += "Last Error Class;";
					headers += "Last Error Code;";
					headers += "Number of Failures;";

					tw.WriteLine(headers.ToString());
					// Empty line between the header and the first data line.
					tw.WriteLine();
					foreach (IP2PBinding binding in _p2pManager.Bindings)
					{
						string line = string.Empty;
						// The client device is taken from the manager's ClientController for every
						// line, whereas the server device comes from each binding's
						// ServerObject.ParentController.
						line += _p2pManager.ClientController.Name + " [" + _p2pManager.ClientController.MacAddress + "];";
						line += binding.ClientObject.Name + " [" + binding.ClientObject.Instance + "];";
						line += binding.ServerObject.ParentController.Name + " [" + binding.ServerObject.ParentController.MacAddress + "];";
						line += binding.ServerObject.Name + " [" + binding.ServerObject.Instance + "];";
						// Direction and priority are exported even though the grid has no column
						// for them, giving thirteen fields against eleven grid columns.
						line += binding.P2PDirection.ToString() + ";";
						line += binding.Priority.ToString() + ";";
						line += binding.DiagnosticInfo.CurrentState + ";";
						line += binding.DiagnosticInfo.CurrentSubState + ";";
						// A default DateTime is written as an empty field; any other value is
						// written through its default ToString, which follows the current
						// culture's date format.
						if (binding.DiagnosticInfo.LastFailureTime.Equals(new DateTime()))
						{
							line += ";";
						}
						else
						{
							line += binding.DiagnosticInfo.LastFailureTime + ";";
						}
						line += binding.DiagnosticInfo.ErrorType + ";";
						line += binding.DiagnosticInfo.ErrorClass + ";";
						line += binding.DiagnosticInfo.ErrorCode + ";";
						line += binding.DiagnosticInfo.NumberOfFailures + ";";
						tw.WriteLine(line.ToString());
					}
					// Closing the writer flushes its buffered text into the stream before the
					// using block disposes the FileStream; without it, buffered lines would not
					// reach the file.
					tw.Close();
				}
			}
		}

		private void diagnosticsGrid_CellClick(object sender, DataGridViewCellEventArgs e)
		{
			// Removes highlighting left by HighlightInfo on any click, including header clicks.
			_DehighlightGrid();
			// Header clicks report row index -1 and are ignored here, so they only sort the
			// column.
			if (e.ColumnIndex >=0 && e.RowIndex >=0)
			{				
				DiagnosticBindingRow row = this.diagnosticsGrid.Rows[e.RowIndex] as DiagnosticBindingRow;
				if (row != null && this._selectedBindingHandler != null)
				{ 
					// Subscribers are called synchronously with the clicked row's binding.
					this._selectedBindingHandler(row.Binding);
				}
			}
		}

		private void menuItemExport_Click(object sender, EventArgs e)
		{
			_ExportDiagnostics();
		}

		private void menuItemExit_Click(object sender, EventArgs e)
		{
			// Goes through FormClosing, so the confirmation prompt still decides whether the form
			// closes.
			Close();
		}

		private void FrmDiagnostics_FormClosing(object sender, FormClosingEventArgs e)
		{
			// Cancels the close whenever _CanClose returns false.
			e.Cancel = !_CanClose();
		}

		protected override void Dispose(bool disposing)
		{
			// Disposes the designer container only during explicit disposal, not from a finalizer.
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Lays out a 976×385 client area: a 24-pixel menu bar docked at the top holding File with
		/// Export and Exit, and the grid placed at (0,24) with height 361 to fill the rest,
		/// anchored on all four sides so it resizes with the form.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmDiagnostics));
			this.menuBar = new Bar();
			this.menuFile = new ButtonItem();
			this.menuItemExport = new ButtonItem();
			this.menuItemExit = new ButtonItem();
			this.diagnosticsGrid = new DataGridView();
			((System.ComponentModel.ISupportInitialize)(this.menuBar)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.diagnosticsGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// menuBar
			// 
			this.menuBar.AccessibleDescription = "DotNetBar Bar (menuBar)";
			this.menuBar.AccessibleName = "DotNetBar Bar";
			this.menuBar.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar;
			this.menuBar.BackgroundImageAlpha = ((byte)(255));
			this.menuBar.Dock = System.Windows.Forms.DockStyle.Top;
			this.menuBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
			this.menuFile});
			this.menuBar.Location = new System.Drawing.Point(0, 0);
			this.menuBar.MenuBar = true;
			this.menuBar.Name = "menuBar";
			this.menuBar.Size = new System.Drawing.Size(976, 24);
			this.menuBar.Stretch = true;
			this.menuBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.menuBar.TabIndex = 0;
			this.menuBar.TabStop = false;
			this.menuBar.Text = "bar1";
			// 
			// menuFile
			// 
			this.menuFile.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuItem;
			this.menuFile.Name = "menuFile";
			this.menuFile.PopupAnimation = DevComponents.DotNetBar.ePopupAnimation.None;
			this.menuFile.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
			this.menuItemExport,
			this.menuItemExit});
			this.menuFile.Text = "menuFile";
			// 
			// menuItemExport
			// 
			this.menuItemExport.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemExport.Icon")));
			this.menuItemExport.Name = "menuItemExport";
			this.menuItemExport.Text = "menuItemExport";
			this.menuItemExport.Click += new System.EventHandler(this.menuItemExport_Click);
			// 
			// menuItemExit
			// 
			this.menuItemExit.BeginGroup = true;
			this.menuItemExit.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemExit.Icon")));
			this.menuItemExit.Name = "menuItemExit";
			this.menuItemExit.Text = "menuItemExit";
			this.menuItemExit.Click += new System.EventHandler(this.menuItemExit_Click);
			// 
			// diagnosticsGrid
			// 
			this.diagnosticsGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.diagnosticsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.diagnosticsGrid.Location = new System.Drawing.Point(0, 24);
			this.diagnosticsGrid.Name = "diagnosticsGrid";
			this.diagnosticsGrid.Size = new System.Drawing.Size(976, 361);
			this.diagnosticsGrid.TabIndex = 1;
			// 
			// FrmDiagnostics
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(976, 385);
			this.Controls.Add(this.diagnosticsGrid);
			this.Controls.Add(this.menuBar);
			this.Name = "FrmDiagnostics";
			this.Text = "FrmDiagnostics";
			((System.ComponentModel.ISupportInitialize)(this.menuBar)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.diagnosticsGrid)).EndInit();
			this.ResumeLayout(false);

		}
	}
}
