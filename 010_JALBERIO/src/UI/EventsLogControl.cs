/*
 * Holds every logged event in a LoggedEventsCollection and shows in a ListView only the events
 * whose level is at or below _maximumVisibleEventLevel. addEvent stores each new event and appends
 * a row only if it passes that level test. Changing the visible level, replacing the collection,
 * or using the More/Less Details menu items rebuilds the whole list through
 * _reevaluateEventsCollection. The context menu's Popup handler turns those two menu items on or
 * off according to MaxAllowedLevel and MinAllowedLevel, and most public members assert they run on
 * the UI thread.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;

namespace JALBERIO.UI
{
	/// <summary>
	/// List view control that displays logged events filtered by detail level.
	/// </summary>
	public class EventsLogControl : System.Windows.Forms.UserControl
	{
		// --------- MENU ID'S -----------
		private const int LESS_DETAILS_INDEX = 6;
		/// <summary>
		/// These indexes must match the Index values given to mnuMoreDetails (5) and mnuLessDetails
		/// (6) in InitializeComponent, because ContextMenu_Popup reaches the items by position.
		/// </summary>
		private const int MORE_DETAILS_INDEX = 5;

		private const string STR_TYPE_ERROR = "Error";
		private const string STR_TYPE_WARNING = "Warning";
		private const string STR_TYPE_INFO = "Information";

		private System.Windows.Forms.ContextMenu contextMenu;
		private System.Windows.Forms.MenuItem menuItem3;
		private System.Windows.Forms.MenuItem menuItem5;
		private System.Windows.Forms.MenuItem mnuSaveLog;
		private System.Windows.Forms.MenuItem mnuPrintLog;
		private System.Windows.Forms.MenuItem mnuClearLog;
		private System.Windows.Forms.MenuItem mnuMoreDetails;
		private System.Windows.Forms.MenuItem mnuLessDetails;
		private System.Windows.Forms.ColumnHeader chType;

		private System.Windows.Forms.ImageList imageList;
		private System.Windows.Forms.ListView logListView;
		private System.Windows.Forms.ColumnHeader chDateTime;
		private System.Windows.Forms.ColumnHeader chInfos;
		private System.Windows.Forms.ColumnHeader chLevel;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Caps only the rows in the ListView; the events collection keeps every event added.
		/// </summary>
		public int maxLoggedEvents = 30000;
		/// <summary>
		/// The setter does not clamp to MaxAllowedLevel/MinAllowedLevel; it stores the value and
		/// rebuilds the list.
		/// </summary>
		public int maximumVisibleEventLevel
		{
			set
			{
				Debug.Assert( InvokeRequired == false, "EventsLogControl.maximumVisibleEventLevel set called from wrong thread");
				_maximumVisibleEventLevel = value;
				_reevaluateEventsCollection();
			}
			get
			{
				return (_maximumVisibleEventLevel);
			}
		}

		/// <summary>
		/// These bounds are only read through Math.Min/Math.Max, so their order does not matter;
		/// with the defaults, the menu steps the level between 0 and 6.
		/// </summary>
		public int MaxAllowedLevel = 0;
		public int MinAllowedLevel = 6;


		private int _maximumVisibleEventLevel = 5;

		public bool levelVisible
		{
			set
			{
				Debug.Assert( InvokeRequired == false, "EventsLogControl.levelVisible set called from wrong thread");
				// Column 3 is hidden by setting its width to 0; its width is saved first in
				// _levelWidth, so showing the column again restores it.
				if( value == true)
					logListView.Columns[3].Width = _levelWidth;
				else
				{
					_levelWidth = logListView.Columns[3].Width;
					logListView.Columns[3].Width = 0;
				}
			}
			get
			{
				Debug.Assert( InvokeRequired == false, "EventsLogControl.levelVisible get called from wrong thread");
				// Visibility is read from the width, so a column dragged to zero width also
				// reports as hidden.
				if( logListView.Columns[3].Width == 0)
					return false;
				else
					return true;
			}
		}
		public int TypeWidth
		{
			get
			{
				return( logListView.Columns[0].Width );
			}
			set
			{
				Debug.Assert( InvokeRequired == false, "EventsLogControl.levelVisible set called from wrong thread");
				logListView.Columns[0].Width = value;
			}
		}

		public int TimeWidth
		{
			get
			{
				return( logListView.Columns[1].Width );
			}
			set
			{
				Debug.Assert( InvokeRequired == false, "EventsLogControl.levelVisible set called from wrong thread");
				logListView.Columns[1].Width = value;
			}
		}

		public int EventWidth
		{
			get
			{
				return( logListView.Columns[2].Width );
			}
			set
			{
				Debug.Assert( InvokeRequired == false, "EventsLogControl.levelVisible set called from wrong thread");
				logListView.Columns[2].Width = value;
			}
		}

		public LoggedEventsCollection LoggedEvents
		{
			set
			{
				Debug.Assert( InvokeRequired == false, "EventsLogControl.LoggedEvents set called from wrong thread");
				// Replacing the collection rebuilds the rows from the new events at the current
				// level.
				events = value;
				_reevaluateEventsCollection();
			}
			get
				{
					return( events );
				}
		}
	
		private LoggedEventsCollection events = new LoggedEventsCollection();
		private int _levelWidth = 50;
		
		public EventsLogControl()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			this.ContextMenu = contextMenu;
			this.ContextMenu.Popup += new EventHandler(this.ContextMenu_Popup);
			mnuClearLog.Click += new EventHandler(this.mnuClearLog_Click);
			mnuSaveLog.Click += new EventHandler(this.mnuSaveLog_Click);
			mnuMoreDetails.Click += new EventHandler(this.mnuMoreDetails_Click);
			mnuLessDetails.Click += new EventHandler(this.mnuLessDetails_Click);
		}

		/// <summary>
		/// Always stores the event and returns true only if it was also shown; for example, with
		/// the level at 5, a level 3 event is shown as "Warning" and returns true, while a level 6
		/// event is kept but hidden and returns false until More Details raises the level to 6.
		/// </summary>
		public bool addEvent( int level, string infos)
		{
			Debug.Assert( InvokeRequired == false, "EventsLogControl.addEvent called from wrong thread" );
			
			LoggedEvent newEvent = new LoggedEvent( DateTime.Now, level, infos);
			events.Add(newEvent);

			// Check if it needs to be displayed on the current display level
			if( level <= _maximumVisibleEventLevel)
			{
				string strEventDesc = level2TypeStr(level);
				ListViewItem lvi = new ListViewItem( new string[] {
					strEventDesc,
					newEvent.timeStamp.ToShortTimeString(),
					newEvent.description,
					newEvent.level.ToString()} );

				// The event level doubles as the image index, so imageList images must be ordered
				// by level.
				lvi.ImageIndex = newEvent.level;
				logListView.Items.Add( lvi );
				// Drops the oldest row once the cap is passed, keeping the newest maxLoggedEvents
				// rows.
				if( logListView.Items.Count > maxLoggedEvents)
					logListView.Items.RemoveAt(0);

				// Scrolls to the newest row.
				logListView.EnsureVisible(logListView.Items.Count - 1 );
			
				return true;
			}
			return false;
		}

		public void Clear()
		{
			Trace.Assert( InvokeRequired == false, "clear called from wrong thread");

			events.Clear();
			logListView.Items.Clear();

		}

		/// <summary>
		/// Rebuilds every row from scratch, in stored order, applying the same level filter and row
		/// cap as addEvent, so only the most recent maxLoggedEvents matching events remain.
		/// </summary>
		private void _reevaluateEventsCollection()
		{

			logListView.Items.Clear();
			logListView.SuspendLayout();
			for( int i = 0; i < events.Count; i++)
			{
				// Check if it needs to be displayed on the current display level
				LoggedEvent newEvent = (LoggedEvent)events[i];
				if( newEvent.level <= _maximumVisibleEventLevel)
				{
					string strEventDesc = level2TypeStr(newEvent.level);
					ListViewItem lvi = new ListViewItem( new string[] {
																			 strEventDesc,
																			 newEvent.timeStamp.ToShortTimeString(),
																			 newEvent.description,
																			 newEvent.level.ToString()} );
	
					lvi.ImageIndex = newEvent.level;
					logListView.Items.Add( lvi );
					if( logListView.Items.Count > maxLoggedEvents)
						logListView.Items.RemoveAt(0);
			
				}
			}
			logListView.ResumeLayout();
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(EventsLogControl));
			this.logListView = new System.Windows.Forms.ListView();
			this.chDateTime = new System.Windows.Forms.ColumnHeader();
			this.chInfos = new System.Windows.Forms.ColumnHeader();
			this.chLevel = new System.Windows.Forms.ColumnHeader();
			this.imageList = new System.Windows.Forms.ImageList(this.components);
			this.contextMenu = new System.Windows.Forms.ContextMenu();
			this.mnuSaveLog = new System.Windows.Forms.MenuItem();
			this.mnuPrintLog = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.mnuClearLog = new System.Windows.Forms.MenuItem();
			this.menuItem5 = new System.Windows.Forms.MenuItem();
			this.mnuMoreDetails = new System.Windows.Forms.MenuItem();
			this.mnuLessDetails = new System.Windows.Forms.MenuItem();
			this.chType = new System.Windows.Forms.ColumnHeader();
			this.SuspendLayout();
			// 
			// logListView
			// 
			this.logListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						  this.chType,
																						  this.chDateTime,
																						  this.chInfos,
																						  this.chLevel});
			this.logListView.Dock = System.Windows.Forms.DockStyle.Fill;
			this.logListView.FullRowSelect = true;
			this.logListView.GridLines = true;
			this.logListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.logListView.Location = new System.Drawing.Point(0, 0);
			this.logListView.Name = "logListView";
			this.logListView.Size = new System.Drawing.Size(680, 216);
			this.logListView.SmallImageList = this.imageList;
			this.logListView.TabIndex = 17;
			this.logListView.View = System.Windows.Forms.View.Details;
			// 
			// chDateTime
			// 
			this.chDateTime.Text = "Time";
			this.chDateTime.Width = 116;
			// 
			// chInfos
			// 
			this.chInfos.Text = "Logged Event";
			this.chInfos.Width = 372;
			// 
			// chLevel
			// 
			this.chLevel.Text = "Lev";
			// 
			// imageList
			// 
			this.imageList.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
			this.imageList.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// contextMenu
			// 
			this.contextMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						this.mnuSaveLog,
																						this.mnuPrintLog,
																						this.menuItem3,
																						this.mnuClearLog,
																						this.menuItem5,
																						this.mnuMoreDetails,
																						this.mnuLessDetails});
			// 
			// mnuSaveLog
			// 
			this.mnuSaveLog.Index = 0;
			this.mnuSaveLog.Text = "&Save...";
			// 
			// mnuPrintLog
			// 
			this.mnuPrintLog.Index = 1;
			this.mnuPrintLog.Text = "&Print...";
			this.mnuPrintLog.Visible = false;
			// 
			// menuItem3
			// 
			this.menuItem3.Index = 2;
			this.menuItem3.Text = "-";
			// 
			// mnuClearLog
			// 
			this.mnuClearLog.Index = 3;
			this.mnuClearLog.Text = "&Clear";
			// 
			// menuItem5
			// 
			this.menuItem5.Index = 4;
			this.menuItem5.Text = "-";
			// 
			// mnuMoreDetails
			// 
			this.mnuMoreDetails.Index = 5;
			this.mnuMoreDetails.Text = "&More Details";
			// 
			// mnuLessDetails
			// 
			this.mnuLessDetails.Index = 6;
			this.mnuLessDetails.Text = "&Less Details";
			// 
			// chType
			// 
			this.chType.Text = "Type";
			this.chType.Width = 100;
			// 
			// EventsLogControl
			// 
			this.Controls.Add(this.logListView);
			this.Name = "EventsLogControl";
			this.Size = new System.Drawing.Size(680, 216);
			this.ResumeLayout(false);

		}
		#endregion

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void mnuClearLog_Click(object sender, EventArgs e)
		{
			this.Clear();
		}

		/// <summary>
		/// Saves the whole events collection, including events hidden by the current level; a
		/// failure is reported in a message box, and cancelling the dialog does nothing.
		/// </summary>
		private void mnuSaveLog_Click(object sender, EventArgs e)
		{
			SaveFileDialog saveFileDlg = new SaveFileDialog();
			saveFileDlg.Filter = "log files (*.log)|*.log";
			saveFileDlg.FilterIndex = 1;
			saveFileDlg.Title = "Save log to file";
			saveFileDlg.DefaultExt = "*.log";
			saveFileDlg.CheckPathExists = true;
			DialogResult dialogResult = saveFileDlg.ShowDialog(this);
			switch( dialogResult )
			{
				case DialogResult.OK:
                    try
                    {
                        events.saveTo(saveFileDlg.FileName);
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show("Failed to save log file " + ex.Message, "Failed to save log file",
                                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                    break;
				default:
					break;
			}

		}

		/// <summary>
		/// Raises the level by one, up to the larger of the two bounds, and rebuilds the list so
		/// newly included events show up.
		/// </summary>
		private void mnuMoreDetails_Click(object sender, EventArgs e)
		{
			if (this._maximumVisibleEventLevel < Math.Max(MaxAllowedLevel,MinAllowedLevel))
			{
				this._maximumVisibleEventLevel++;
				this._reevaluateEventsCollection();
			}
		}

		/// <summary>
		/// Lowers the level by one, down to the smaller of the two bounds, and rebuilds the list.
		/// </summary>
		private void mnuLessDetails_Click(object sender, EventArgs e)
		{
			if (this._maximumVisibleEventLevel > Math.Min(MaxAllowedLevel,MinAllowedLevel))
			{
				this._maximumVisibleEventLevel--;
				this._reevaluateEventsCollection();
			}
		}
		/// <summary>
		/// Disables Less Details only when the level equals the lower bound and More Details only
		/// when it equals the upper bound.
		/// </summary>
		private void ContextMenu_Popup(object sender, System.EventArgs e)
		{
			if (this._maximumVisibleEventLevel == Math.Min(MaxAllowedLevel,MinAllowedLevel))
				this.ContextMenu.MenuItems[LESS_DETAILS_INDEX].Enabled = false;
			else
				this.ContextMenu.MenuItems[LESS_DETAILS_INDEX].Enabled = true;

			if (this._maximumVisibleEventLevel == Math.Max(MaxAllowedLevel,MinAllowedLevel))
				this.ContextMenu.MenuItems[MORE_DETAILS_INDEX].Enabled = false;
			else
				this.ContextMenu.MenuItems[MORE_DETAILS_INDEX].Enabled = true;
		}

		private string level2TypeStr(int level)
		{
            // Levels below 2 map to "Error", 2 through 4 to "Warning", and 5 or more to
            // "Information"; for example, 0 gives Error, 3 gives Warning and 6 gives Information.
            return level < 2 ? STR_TYPE_ERROR : level < 5 ? STR_TYPE_WARNING : STR_TYPE_INFO;
		}
	}
}
