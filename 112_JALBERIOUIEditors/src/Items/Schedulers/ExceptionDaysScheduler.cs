/*
 * A WinForms control that edits a fixed number of yearly exception-day ranges (begin month and
 * day, end month and day, status), each shown as an all-day appointment on a monthly calendar. The
 * DefaultValue setter turns a struct value into SchedEvents in WeekEvents, and then into calendar
 * appointments. A range whose begin month is on or before today's month is placed both in this
 * year and in the next, so adding, removing and moving an appointment also touches its copy in the
 * other year. Each edit rebuilds WeekEvents from the appointments. NewValue packs them back into a
 * struct of the same type, so DefaultValue must be set before NewValue or any add is used.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.Types;
using ComponentGo.Calendars;
using JALBERIO.Common.Utilities;
using System.Globalization;


namespace JALBERIO.UI.Editors.Items.Schedulers
{
	/// <summary>
	/// Summary description for ExceptionDaysScheduler.
	/// </summary>
	public class ExceptionDaysScheduler : System.Windows.Forms.UserControl, IScheduler
	{
		#region Fields (33) 

		/// <summary>
		/// When true, the next SelectionChanged takes a fresh snapshot of the selected appointment.
		/// A drag-drop sets it back to true, and taking the snapshot clears it.
		/// </summary>
		private bool appMoved = true;
		private ComponentGo.Calendars.MonthlyCalendar MonthlyCalendar;
		private System.ComponentModel.Container components;
		private System.Windows.Forms.ContextMenu EventContextMenu;
		/// <summary>
		/// ResColor, ResStatus and ResValue are parallel arrays indexed by status index, which is
		/// also the position of an item in the status submenus. They must keep the same length.
		/// </summary>
		private System.Drawing.Color[] ResColor = new System.Drawing.Color[] {Color.LightBlue,Color.LightCoral,Color.LightSeaGreen};
		private System.Windows.Forms.ComboBox MonthComboBox;
		private System.Windows.Forms.Button button_next;
		private System.Windows.Forms.Button button_prev;
		private System.Windows.Forms.ContextMenu StatusContextMenu;
		private System.Windows.Forms.Label lblAnno;
		private string[] ResStatus = new string[]{"Holiday","Alternate"};
		private int[] ResValue = new int[]{1,2};
		/// <summary>
		/// _selectedApp holds the selected appointment's dates from before a drag, and
		/// _selectedSource is the appointment it was taken from.
		/// </summary>
		private ComponentGo.Calendars.Appointment _selectedApp;
		private ComponentGo.Calendars.Appointment _selectedSource;
		/// <summary>
		/// Mirrors the calendar's appointments as SchedEvents. It is rebuilt after every edit and
		/// read by NewValue.
		/// </summary>
		internal SchedEventCollection WeekEvents;
		private JALBERIO.Common.Types.IStructValue DefSchedVal;
		/// <summary>
		/// The last mouse-down position, where the status menu is shown.
		/// </summary>
		private System.Drawing.Point clickPoint = new Point();
		private string _title;
		private System.Drawing.Size _defSize;
 
		#endregion Fields 

		#region Constructors (1) 

		public ExceptionDaysScheduler()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Must run after InitializeComponent, which creates the two context menus that this
			// fills.
			ContextMenu_Init();
			WeekEvents = new SchedEventCollection(new System.TimeSpan(1, 0, 0, 0));

			MonthComboBox.Items.Clear();
			// Adds twelve names, January at index 0, so a combo box index is always month minus
			// one.
			for ( int i = 1 ; i < 13 ; i++ )
			{
				DateTime TheMonth = new DateTime( DateTime.Today.Year, i, 1 );
				MonthComboBox.Items.Add( TheMonth.ToString("MMMM") );
			}
			DateTime TheCurrentMonth = DateTime.Today;
			// Setting SelectedIndex raises SelectedIndexChanged, which already runs currentMonth.
			MonthComboBox.SelectedIndex = TheCurrentMonth.Month - 1 ;
			MonthlyCalendar.FirstDate = new DateTime(TheCurrentMonth.Year ,TheCurrentMonth.Month,1,0,0,0,0);
		}

		#endregion Constructors 

		#region Properties (11) 

		/// <summary>
		/// Hides the base Size. The setter sizes the calendar from base.Size before assigning the
		/// new value, so it is the SizeChanged handler (Size = base.Size) that gives the calendar
		/// the current size, less 25 pixels for the header row: 336x320 gives 336x295.
		/// </summary>
		public System.Drawing.Size Size
		{
			get
			{
				Size s = base.Size;
				return new Size(s.Width, base.Size.Height);
			}
			set
			{
				this.MonthlyCalendar.Size = new Size(base.Size.Width, base.Size.Height - 25);
				base.Size = value;
			}
		}
		/// <summary>
		/// Rebuilds both context menus so their items match the new labels; StatusValue and
		/// StatusColor do not touch the menus.
		/// </summary>
		public string[] StatusLabel
		{
			set
			{
				ResStatus = value;
				ContextMenu_Init();
			}
		}
		public int[] StatusValue
		{
			set
			{
				ResValue = value;
			}
		}
		public System.Drawing.Color[] StatusColor
		{
			set
			{
				ResColor = value;
			}
		}
		public string[] DayLabels
		{
			set
			{
			}
		}
		public virtual string[] DayNames
		{
			set
			{
			}
		}
		/// <summary>
		/// Filled by setTitle.
		/// </summary>
		public string Title
		{
			get
			{
				return _title;
			}
		}
		/// <summary>
		/// Filled by setSize.
		/// </summary>
		public System.Drawing.Size DefaultContainerSize
		{
			get
			{
				return _defSize;
			}
		}

		/// <summary>
		/// create a new Scheduler
		/// </summary>
		public IValue NewValue
		{
			// Gets appointments into WeekEvents, drops fake events, and writes each remaining
			// event into one struct entry. Years are discarded, so an entry keeps only months,
			// days and status.
			get 
			{
				IValue[][] NewVal;
				JALBERIO.Common.Types.IStructType SchedType = (IStructType)DefSchedVal.Type;

				// Only the first Fields.Count rows get five slots; later rows stay null.
				NewVal = new IValue[25][];
				int i;
				for (i = 0; i < DefSchedVal.Fields.Count ; i ++ )
					NewVal[i] = new IValue[5];

				// Sorts and packs the events, and may regenerate the appointments from the packed
				// result.
				Gen_EventCollfromAppColl(MonthlyCalendar, WeekEvents);

				int n = 0;
				// Fake events are removed from a clone, not from WeekEvents itself.
				SchedEventCollection cleanWeekEve = (SchedEventCollection)WeekEvents.Clone();
				cleanWeekEve.RemoveFakeEvents();
				foreach (SchedEvent ap in cleanWeekEve)
				{
					// Events beyond the capacity of the struct are not stored.
					if (n < DefSchedVal.Fields.Count) 
					{
						NewVal[n][0] = ((JALBERIO.Common.Types.IStructType)SchedType.Fields[n]).Fields[0].CreateValue((double)ap.dateBegin.Month);
						NewVal[n][1] = ((JALBERIO.Common.Types.IStructType)SchedType.Fields[n]).Fields[1].CreateValue((double)ap.dateBegin.Day); 
						NewVal[n][2] = ((JALBERIO.Common.Types.IStructType)SchedType.Fields[n]).Fields[2].CreateValue((double)ap.dateEnd.Month); 
						NewVal[n][3] = ((JALBERIO.Common.Types.IStructType)SchedType.Fields[n]).Fields[3].CreateValue((double)ap.dateEnd.Day); 
						NewVal[n][4] = ((JALBERIO.Common.Types.IStructType)SchedType.Fields[n]).Fields[4].CreateValue(ap.Value); 
						n++;
					}
				}
				// Pads unused entries with zero dates and status 255. A zero begin month is what
				// IsEventNull reads back as an empty entry.
				for (; n < DefSchedVal.Fields.Count; n++)
				{
					NewVal[n][0] = ((JALBERIO.Common.Types.IStructType)SchedType.Fields[n]).Fields[0].CreateValue(0d);
					NewVal[n][1] = ((JALBERIO.Common.Types.IStructType)SchedType.Fields[n]).Fields[1].CreateValue(0d);
					NewVal[n][2] = ((JALBERIO.Common.Types.IStructType)SchedType.Fields[n]).Fields[2].CreateValue(0d);
					NewVal[n][3] = ((JALBERIO.Common.Types.IStructType)SchedType.Fields[n]).Fields[3].CreateValue(0d);
					NewVal[n][4] = ((JALBERIO.Common.Types.IStructType)SchedType.Fields[n]).Fields[4].CreateValue(255);
				}
				object obj = new CSchedulerValues( DefSchedVal.Type as IStructType, NewVal  );
				IValue NewScheduler = DefSchedVal.Type.CreateValue(obj);
				// Brings the calendar's first date and year label back in line with the combo box.
				currentMonth();
				return NewScheduler;
			}
		}

		/// <summary>
		/// set a default scheduler value (called by ValueProvider)
		/// </summary>
		public JALBERIO.Common.Types.IValue DefaultValue
		{
			get
			{
				return DefSchedVal;
			}
			set
			{
				// Values whose type fails checkType are ignored and leave the current state
				// unchanged.
				if (WOCompiler.checkType(value.Type))
				{
					DefSchedVal = (IStructValue)value;
					if (DefSchedVal != null)
					{
						// Every non-empty entry is re-read, so earlier events do not survive a new
						// value.
						WeekEvents.Clear();

						foreach (IValue fields in DefSchedVal.Fields)
						{
							IStructValue Event = (IStructValue)fields;
							if (!IsEventNull(Event))
							{
								INumericValue BeginMonth = (INumericValue)Event.Fields[0];
								INumericValue BeginDay = (INumericValue)Event.Fields[1];
								INumericValue EndMonth = (INumericValue)Event.Fields[2];
								INumericValue EndDay = (INumericValue)Event.Fields[3];
								IEnumValue Status = (IEnumValue)Event.Fields[4];

								int iBeginMonth = (int)BeginMonth.ToNumeric();
								int iEndMonth = (int)EndMonth.ToNumeric();
								// Both years start at today's year; endyear moves forward below
								// when the range wraps past December.
								int startyear = DateTime.Today.Year;
								int endyear = DateTime.Today.Year;
								int iBeginDay = (int) BeginDay.ToNumeric();
								int iEndDay = (int) EndDay.ToNumeric();
								int Val = Status.ToNumeric();
								// Feb 29 in a non-leap year becomes Mar 1, because the DateTime
								// constructor in _addEvent would otherwise throw and the event
								// would be dropped.
								if ((iBeginMonth == 2) && (iBeginDay == 29) && (!DateTime.IsLeapYear(startyear)))
								{ 
									iBeginMonth = 3;
									iBeginDay = 1;
								}
								if ((iEndMonth == 2) && (iEndDay == 29) && (!DateTime.IsLeapYear(endyear)))
								{ 
									iEndMonth = 3;
									iEndDay = 1;
								}
								// A wrapping range ends in the following year, so a Feb 29 end is
								// checked against that year.
								if ((iBeginMonth > iEndMonth) && (iEndMonth == 2) && (iEndDay == 29) && (!DateTime.IsLeapYear(endyear+1)))
								{ 
									iEndMonth = 3;
									iEndDay = 1;
								}
							

								// Today in June of year Y: a range 1/10–2/3 is added for Y+1 and
								// for Y. A range 11/20–2/5 wraps and begins after June, so it is
								// added once, from Y-11-20 to Y+1-02-05.
								if (iBeginMonth <= DateTime.Today.Month)
									_addEvent(startyear+1, iBeginMonth, iBeginDay, (iBeginMonth > iEndMonth) ? endyear+2 : endyear+1, iEndMonth, iEndDay, Val);
								if (iBeginMonth > iEndMonth)
									endyear ++;
								_addEvent(startyear, iBeginMonth, iBeginDay, endyear, iEndMonth, iEndDay, Val);
							}
						}
						// Replaces every appointment with one for each event, then shows today's
						// month.
						Gen_AppCollfromEventColl(WeekEvents, MonthlyCalendar);
					MonthlyCalendar.FirstDate = new DateTime(DateTime.Today.Year,DateTime.Today.Month,1,0,0,0,0);
					}
					else
						throw new System.InvalidCastException("Valid type for Exception Days Calendar is 40070");
				}
			}
		}

		/// <summary>
		/// This procedure returns the status index
		/// which matches with the given value
		/// </summary>
		/// <param name="val">Status value</param>
		/// <returns></returns>
		private int getIndexFromValue(int val)
		{
			// Returns the index of the first match, or ResValue.Length when no value matches.
			int i= 0;
			for (i=0 ; i<ResValue.Length ; i++)
			{
				if (ResValue[i] == val)
					break;
			}
			return i;
		}

		#endregion Properties 

		#region Methods (33) 

		// Protected Methods (1) 

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		// Private Methods (33) 

		private void _addEvent(int startYear, int startMonth, int startDay, int endYear, int endMonth, int endDay, int status)
		{
			// Spans from midnight on the begin day to 23:59:59 on the end day. An impossible date
			// makes the DateTime constructor throw and is skipped silently, as is a status that is
			// not in ResValue.
			SchedEvent newEvent = null;
			try 
			{
				DateTime dateBegin =  new DateTime(startYear, startMonth, startDay, 0,0,0,0);
				DateTime dateEnd = new DateTime(endYear, endMonth, endDay, 23,59,59,0);

				if (isValidStatus(status))
					newEvent = new SchedEvent(dateBegin, dateEnd, status);
			}
			catch {  }
			if (newEvent != null)
				WeekEvents.Add(newEvent);
		}

		/// <summary>
		/// select the correct appointment from 
		/// what the user inserted
		/// </summary>
		/// <param name="index"></param>
		private void selectAppointment(int index)
		{
			// index is the status chosen in the status menu. The end passed on is one day before
			// SelectedDateEnd.
			DateTime dt1 = MonthlyCalendar.SelectedDateBegin;
			DateTime dt2 = MonthlyCalendar.SelectedDateEnd - new System.TimeSpan(1, 0, 0, 0);

			_addAllAppointments(dt1, dt2, index);
		}

		/// <summary>
		/// Add Appointment on the calendar
		/// </summary>
		/// <param name="d1"></param>
		/// <param name="d2"></param>
		/// <param name="index"></param>
		private void _addAllAppointments(DateTime d1, DateTime d2, int index)
		{
			// Adds the range, and when it was added and begins in or before today's month, also
			// adds the copy in the other year of the window. Today in June of Y: March Y gives a
			// copy in March Y+1, and March Y+1 gives a copy in March Y.
			int d1_year = d1.Year;
			int d2_year = d2.Year;
			int d1_day = d1.Day;
			int d2_day = d2.Day;
			int d1_month = d1.Month;
			int d2_month = d2.Month;
			bool appAdded ; 
			
			// per compatibilità con quanto precedentemente programmato, gli eventi andranno ad
			//agire su due anni... del passato prossimo e su un anno del futuro prossimissimo..ndr
			appAdded = _AddAppointment(d1, d2, index);
			if (appAdded)
			{
				if (d1_month <= DateTime.Today.Month) //caso di anno che rimanda al prossimo..
				{
					//è un evento che andrà a lavorare su due colonne..una del passato ed una del futuro..
					//1) anno di inizio dell'evento
					if (d1_year > DateTime.Today.Year)
						d1_year --;
					else
						d1_year ++;

					//2) anno di fine dell'evento
					if (d2_year > DateTime.Today.Year)
						d2_year --;
					else
						d2_year ++;

					// A copy landing on an impossible date, such as Feb 29 in a non-leap year,
					// throws and is skipped.
					try
					{
						d1 = new DateTime(d1_year, d1_month, d1_day);
						d2 = new DateTime(d2_year, d2_month, d2_day);
						_AddAppointment(d1, d2, index);
					}
					catch (Exception)
					{
					}
				}
			}
		}

		/// <summary>
		/// Subroutine to add the Appointment
		/// </summary>
		/// <param name="d1">Begin date</param>
		/// <param name="d2">End date</param>
		/// <param name="index">Status index</param>
		/// <returns></returns>
		private bool _AddAppointment(DateTime d1, DateTime d2, int index)
		{
			// Returns false only when the event limit is hit. The function also returns true when
			// it adds nothing: when the dates are reversed, an appointment is selected, or one
			// already exists at d1.
			bool stillAdd = true;
			ComponentGo.Calendars.Appointment ext = MonthlyCalendar.Appointments.FirstSelected;
			//if the dates are incorrect, cancel the action
			if ((d2 >= d1) && (ext == null) && (MonthlyCalendar.Appointments.Find(d1).Length == 0))
			{ 
				ext = new ExtendedAppointment();
				ext.DateBegin = new DateTime (d1.Year, d1.Month, d1.Day);
				ext.DateEnd = new DateTime (d2.Year, d2.Month, d2.Day);
				ext.BusyColor = Color.Navy;
				ext.BackColor = ResColor[index];
				ext.Text = ResStatus[index];
				((ExtendedAppointment)ext).Status = ResValue[index];
				ext.AllDay = true;
				
				// Checks capacity against a trial collection before touching the calendar.
				SchedEventCollection WeeklyEvents = _simulateAddEvent((ExtendedAppointment)ext);

				//if there aren't any problems with the number of events, than add
				if ((WeeklyEvents.Count  <= DefSchedVal.Fields.Count))
				{
					MonthlyCalendar.Appointments.Add(ext);
					ext.EnsureVisible();
					MonthlyCalendar.Refresh();
					// Keeps WeekEvents in step with the appointment just added.
					Rebuild_SchedEventCollection();
				}
				else 
				{
					MessageBox.Show("The number of events exceeds the limits.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
					stillAdd = false;
				}
			
			}
			return stillAdd;
		}

		/// <summary>
		/// Simulate the system while has to add a new appointment
		/// </summary>
		/// <param name="ap">Appointment generator</param>
		/// <returns>the planimetry</returns>
		private SchedEventCollection _simulateAddEvent(ExtendedAppointment ap)
		{
			// Builds a throwaway collection from every appointment plus the candidate, then sorts,
			// packs and removes fake events. Neither the calendar nor WeekEvents is changed.
			SchedEvent a;

			SchedEventCollection WeeklyEvents = new SchedEventCollection(new TimeSpan(1, 0, 0, 0));

			foreach (ExtendedAppointment ext in MonthlyCalendar.Appointments)
			{
				a = new SchedEvent(ext.DateBegin, ext.DateEnd, ext.Status);
				WeeklyEvents.Add(a);
			}
			a = new SchedEvent(ap.DateBegin, ap.DateEnd, ap.Status);
			WeeklyEvents.Add(a);
			WeeklyEvents.SortList();
			WeeklyEvents.Pack();
			WeeklyEvents.RemoveFakeEvents();
			return WeeklyEvents;
		}

		/// <summary>
		/// advance the month selectbox..
		/// </summary>
		private void nextMonth()
		{
			// Wraps December to January. The SelectedIndexChanged handler then moves the calendar.
			int iMonth = MonthComboBox.SelectedIndex + 1;
			if (iMonth > 11)
				iMonth = 0;
			MonthComboBox.SelectedIndex = iMonth;
		}

		/// <summary>
		/// set the controls to the correct month
		/// </summary>
		private void currentMonth()
		{
			// A month before today's month is shown in next year, any other month in this year.
			// Today in June of Y: March shows March Y+1, and June shows June Y. This is the same
			// window that DefaultValue fills.
			int iMonth = MonthComboBox.SelectedIndex + 1;
			int iYear = DateTime.Today.Year;
			if (iMonth < DateTime.Today.Month)
				iYear ++;
			MonthlyCalendar.FirstDate = new DateTime(iYear ,iMonth,1,0,0,0,0);
			lblAnno.Text = "" + iYear;
		}
		
		/// <summary>
		/// get back the monthcombobox before the actual month
		/// </summary>
		private void previousMonth()
		{
			int iMonth = MonthComboBox.SelectedIndex - 1;
			if (iMonth < 0)
				iMonth = 11;
			MonthComboBox.SelectedIndex = iMonth;
		}

		/// <summary>
		/// This function returns TRUE if an event has a NULL indicator
		/// </summary>
		/// <param name="Event"></param>
		/// <returns></returns>
		private bool IsEventNull(IValue Event)
		{
			bool result = false;
			INumericValue ValBeginMonth = (INumericValue)((IStructValue)Event).Fields[0];
			// An entry counts as empty when its begin month is missing or zero, which matches the
			// padding NewValue writes.
			result = ((ValBeginMonth == null)  || (ValBeginMonth.ToNumeric() == 0));			
			return result;
		}

		/// <summary>
		/// Get a value and return if it's a valid status value
		/// </summary>
		/// <param name="n"></param>
		/// <returns></returns>
		private bool isValidStatus(int n)
		{
			for (int i =0; i< ResValue.Length; i++ ){
				if (ResValue[i] == n)
					return true;
			}
			return false;
		}

		/// <summary>
		/// Generate the event collection form the appointments
		/// </summary>
		private void Gen_EventCollfromAppColl(ComponentGo.Calendars.MonthlyCalendar MonthlyCalendar, SchedEventCollection EveColl)
		{
			// Appends to EveColl without clearing it, so a caller that wants a fresh set must
			// clear it first, as Rebuild_SchedEventCollection does.
			foreach (ExtendedAppointment ap in MonthlyCalendar.Appointments)
			{
				SchedEvent event2add = new SchedEvent(ap.DateBegin, ap.DateEnd, ap.Status);
				EveColl.Add(event2add);
			}

			if (EveColl.Count > 1)
			{
				EveColl.SortList();
				// When Pack returns true, the calendar is redrawn from the packed events so the
				// display matches them.
				if (EveColl.Pack())
					Gen_AppCollfromEventColl(EveColl, MonthlyCalendar);
			}

		}

		/// <summary>
		/// Create the appointments from the events and
		/// add the correct events color
		/// </summary>
		private void Gen_AppCollfromEventColl(SchedEventCollection EveColl, ComponentGo.Calendars.MonthlyCalendar MonthlyCalendar)
		{
			// All appointments are replaced. Each one ends at 23:59:59 on its event's end day.
			MonthlyCalendar.Appointments.Clear();
			int index;
			foreach (SchedEvent SchedEve in EveColl)
			{
				ExtendedAppointment ap = new ExtendedAppointment(
					SchedEve.dateBegin , 
					new DateTime(SchedEve.dateEnd.Year, SchedEve.dateEnd.Month, SchedEve.dateEnd.Day, 23, 59 ,59),
					SchedEve.Value);
				ap.BusyColor = Color.Navy;
				ap.Status = SchedEve.Value;
				index = 0;

				// Finds the status index by value: value 2 gives index 1, which is LightCoral and
				// "Alternate".
				foreach (int val in ResValue)
				{
					if (ResValue[index] == SchedEve.Value)
						break;
					index ++;
				}

				// Events whose value is not in ResValue get no appointment.
				if (index < ResValue.Length)
				{
					ap.BackColor = ResColor[index];
					ap.Text = ResStatus[index];
					ap.AllDay = true;
					MonthlyCalendar.Appointments.Add(ap);
				}
			}
			MonthlyCalendar.Refresh();
				
		}

		/// <summary>
		/// Reset the array collection to the correct appointments..
		/// </summary>
		private void Rebuild_SchedEventCollection()
		{
			WeekEvents.Clear();
			Gen_EventCollfromAppColl(MonthlyCalendar, WeekEvents);
		}

		private void ContextMenu_Init()
		{
			// Clearing first lets StatusLabel call this again without duplicating items.
			EventContextMenu.MenuItems.Clear();
			StatusContextMenu.MenuItems.Clear();
			MenuItem[] mn1 = new MenuItem[ResStatus.Length];
			MenuItem[] mn2 = new MenuItem[ResStatus.Length];

			//build the menus..
			for (int i = 0 ; i < ResStatus.Length ; i ++)
			{
				mn1[i] = new MenuItem(ResStatus[i]);
				mn2[i] = new MenuItem(ResStatus[i]);
				mn1[i].Click += new System.EventHandler(this.MenuItemStatus_Select);
				mn2[i].Click += new System.EventHandler(this.MenuStatus_Select);
			}
			// The free-space menu has a single "Status" submenu whose items add a new event with
			// that status.
			StatusContextMenu.MenuItems.Add("Status", mn2);
			// The appointment menu changes the status of the selected appointments or removes
			// them. In both submenus, an item's Index is the status index.
			EventContextMenu.MenuItems.Add("Change Status", mn1);
			EventContextMenu.MenuItems.Add("Remove Event", new System.EventHandler(MenuItemRemove_Select));
		}

		/// <summary>
		/// Designer layout. It also wires the calendar, combo box, button and resize handlers that
		/// drive the rest of the control.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(JALBERIO.UI.Editors.Items.Schedulers.ExceptionDaysScheduler));
			this.MonthlyCalendar = new ComponentGo.Calendars.MonthlyCalendar();
			this.MonthComboBox = new System.Windows.Forms.ComboBox();
			this.EventContextMenu = new System.Windows.Forms.ContextMenu();
			this.button_next = new System.Windows.Forms.Button();
			this.button_prev = new System.Windows.Forms.Button();
			this.StatusContextMenu = new System.Windows.Forms.ContextMenu();
			this.lblAnno = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// MonthlyCalendar
			// 
			this.MonthlyCalendar.EnableEditInPlace = false;
			this.MonthlyCalendar.FreeDay = ((ComponentGo.Calendars.FreeDays)(0));
			this.MonthlyCalendar.FreeHourColor = System.Drawing.Color.White;
			this.MonthlyCalendar.Location = new System.Drawing.Point(0, 24);
			this.MonthlyCalendar.Name = "MonthlyCalendar";
			this.MonthlyCalendar.ScrollBars = System.Windows.Forms.ScrollBars.None;
			this.MonthlyCalendar.Size = new System.Drawing.Size(336, 280);
			this.MonthlyCalendar.TabIndex = 0;
			this.MonthlyCalendar.TodayMarkerVisible = false;
			this.MonthlyCalendar.WorkHourColor = System.Drawing.Color.White;
			this.MonthlyCalendar.WorkHourColorSecond = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.MonthlyCalendar.KeyDown += new System.Windows.Forms.KeyEventHandler(this.MonthlyCalendar_KeyDown);
			this.MonthlyCalendar.SelectionChanged += new ComponentGo.Calendars.AppointmentEventHandler(this.MonthlyCalendar_SelectionChanged);
			this.MonthlyCalendar.MouseDown += new System.Windows.Forms.MouseEventHandler(this.MonthlyCalendar_MouseDown);
			this.MonthlyCalendar.Default += new System.EventHandler(this.MonthlyCalendar_Default);
			this.MonthlyCalendar.AppointmentChanged += new ComponentGo.Calendars.AppointmentEventHandler(this.MonthlyCalendar_AppointmentChanged);
			this.MonthlyCalendar.MouseUp += new System.Windows.Forms.MouseEventHandler(this.MonthlyCalendar_MouseUp);
			// 
			// MonthComboBox
			// 
			this.MonthComboBox.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.MonthComboBox.Location = new System.Drawing.Point(24, 0);
			this.MonthComboBox.MaxDropDownItems = 12;
			this.MonthComboBox.Name = "MonthComboBox";
			this.MonthComboBox.Size = new System.Drawing.Size(121, 21);
			this.MonthComboBox.TabIndex = 3;
			this.MonthComboBox.SelectedIndexChanged += new System.EventHandler(this.MonthComboBox_SelectedIndexChanged);
			// 
			// button_next
			// 
			this.button_next.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.button_next.Image = ((System.Drawing.Image)(resources.GetObject("button_next.Image")));
			this.button_next.Location = new System.Drawing.Point(144, 0);
			this.button_next.Name = "button_next";
			this.button_next.Size = new System.Drawing.Size(21, 21);
			this.button_next.TabIndex = 4;
			this.button_next.Text = ">";
			this.button_next.Click += new System.EventHandler(this.button_next_Click);
			// 
			// button_prev
			// 
			this.button_prev.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.button_prev.Image = ((System.Drawing.Image)(resources.GetObject("button_prev.Image")));
			this.button_prev.Location = new System.Drawing.Point(0, 0);
			this.button_prev.Name = "button_prev";
			this.button_prev.Size = new System.Drawing.Size(21, 21);
			this.button_prev.TabIndex = 4;
			this.button_prev.Text = "<";
			this.button_prev.Click += new System.EventHandler(this.button_prev_Click);
			// 
			// lblAnno
			// 
			this.lblAnno.Font = new System.Drawing.Font("Verdana", 12F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic))), System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblAnno.Location = new System.Drawing.Point(176, 0);
			this.lblAnno.Name = "lblAnno";
			this.lblAnno.Size = new System.Drawing.Size(72, 16);
			this.lblAnno.TabIndex = 5;
			this.lblAnno.Text = "ANNO";
			// 
			// ExceptionDaysScheduler
			// 
			this.Controls.Add(this.lblAnno);
			this.Controls.Add(this.button_next);
			this.Controls.Add(this.MonthComboBox);
			this.Controls.Add(this.MonthlyCalendar);
			this.Controls.Add(this.button_prev);
			this.Name = "ExceptionDaysScheduler";
			this.Size = new System.Drawing.Size(336, 320);
			this.SizeChanged += new System.EventHandler(this.ExceptionDaysScheduler_SizeChanged);
			this.ResumeLayout(false);

		}

		private void MenuItemRemove_Select(object sender,System.EventArgs e)
		{
			RemoveEvents();
		}

		/// <summary>
		/// Removes the selected event
		/// </summary>
		private void RemoveEvents()
		{
			DateTime dt1;
			DateTime dt2;
			int d1_year, d2_year;
			int d1_month, d2_month;
			ComponentGo.Calendars.Appointment ap1; 
			// Removes each selected appointment, and for ranges beginning in or before today's
			// month, also the copy found at the same begin day in the other year.
			foreach (ComponentGo.Calendars.Appointment ap in MonthlyCalendar.Appointments.Selected){
				dt1 = ap.DateBegin;
				dt2 = ap.DateEnd;
				d1_year = dt1.Year;
				d2_year = dt2.Year;
				d1_month = dt1.Month;
				d2_month = dt2.Month;
				MonthlyCalendar.Appointments.Remove(ap);
				if (d1_month <= DateTime.Today.Month) //caso di anno che rimanda al prossimo..
				{
					//è un evento che andrà a lavorare su due colonne..una del passato ed una del futuro..
					if (d1_year > DateTime.Today.Year)
						d1_year --;
					else
						d1_year ++;
					if (d2_year > DateTime.Today.Year)
						d2_year --;
					else
						d2_year ++;

					// A missing copy or an impossible date lands in the empty catch, so only the
					// selected appointment is removed.
					try
					{
						dt1 = new DateTime(d1_year, d1_month, dt1.Day);
						dt2 = new DateTime(d2_year, d2_month, dt2.Day);
						ap1 = MonthlyCalendar.Appointments.FindFirst(dt1);
						MonthlyCalendar.Appointments.Remove(ap1);
					}
					catch 
					{
					}
				} 
			}			
			// WeekEvents is rebuilt once, after all removals.
			Rebuild_SchedEventCollection();
		}

		private void MenuItemStatus_Select(object sender, System.EventArgs e)
		{
			ExtendedAppointment ap; 
			foreach (ComponentGo.Calendars.Appointment ap2 in MonthlyCalendar.Appointments.Selected)
			{
				ap = (ExtendedAppointment)ap2;
				// The clicked item's Index within its submenu selects the value, color and label.
				ap.Status = ResValue[((MenuItem)sender).Index];
				ap.BackColor = ResColor[((MenuItem)sender).Index];
				ap.Text = ((MenuItem)sender).Text;
			}
			
			Rebuild_SchedEventCollection();
		}
		
		private void MenuStatus_Select(object sender, System.EventArgs e)
		{
			// Adds an event with the chosen status over the current selection, then realigns the
			// view with the combo box.
			selectAppointment(((MenuItem)sender).Index);
			MonthlyCalendar.Refresh();
			currentMonth();
		}

		private void MonthlyCalendar_Default(object sender, System.EventArgs e)
		{
            // Show context menu

            StatusContextMenu.Show(this, clickPoint);
		}

		private void MonthlyCalendar_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			Point pt = new Point(e.X, e.Y);
			ComponentGo.Calendars.Appointment ap = MonthlyCalendar.HitAppointmentTest(pt);
			if (e.Button == MouseButtons.Right)
			{
				if (ap!=null)
                {
                    // Hit inside appointment
					ap.Selected = true;
					// The appointment menu appears at the release point, while the free-space menu
					// below uses the mouse-down point.
					EventContextMenu.Show(this, pt);
                }
                else
                {
                    // Hit free space
                    // selection might start here -> show context menu

                    DateTime dt   = MonthlyCalendar.HitDateTimeTest(pt);
                    DateTime dtB  = MonthlyCalendar.SelectedDateBegin;
                    DateTime dtE  = MonthlyCalendar.SelectedDateEnd;
                    // if the hit point lies outside the selection
                    // we have to modify it

                    if ( dt < dtB || dt > dtE )
                    {
                        // -> make selection 

                        dtB = dtE = dt;
                    }

                    MonthlyCalendar.SelectedDateBegin = dtB;
                    MonthlyCalendar.SelectedDateEnd   = dtE;

                    // Show context menu
                    StatusContextMenu.Show(this, clickPoint);
                }
			}
			MonthlyCalendar.Refresh();
		}

		private void ExceptionDaysScheduler_SizeChanged(object sender, System.EventArgs e)
		{
			// Routes through the hiding Size setter so the calendar follows the control's size.
			Size = base.Size;
		}

		private void MonthComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			currentMonth();
		}

		private void button_next_Click(object sender, System.EventArgs e)
		{
			nextMonth();
		}

		private void button_prev_Click(object sender, System.EventArgs e)
		{
			previousMonth();
		}
		
		private void MonthlyCalendar_MouseDown(object sender, MouseEventArgs e)
		{
			clickPoint = new Point ( e.X, e.Y );
		}

		private void MonthlyCalendar_AppointmentChanged(object sender, AppointmentEventArgs args)
		{
			// After an appointment changes, its copy in the other year must follow. The handler
			// looks one year back at the begin date, then at the end date, then one year ahead at
			// each. The first hit is removed, and the appointment is re-added with its copy.
			DateTime dt1 = args.Appointment.DateBegin;
			DateTime dt2 = args.Appointment.DateEnd;
			DateTime newDate1 = new DateTime( dt1.Year - 1, dt1.Month, dt1.Day, dt1.Hour, dt1.Minute, dt1.Second);
			DateTime newDate2 = new DateTime( dt2.Year - 1, dt2.Month, dt2.Day, dt2.Hour, dt2.Minute, dt2.Second);
			// For a drag-drop the search uses the snapshot taken before the move, because the copy
			// still sits at the old dates. Example: a move from Mar 3 of Y+1 to Mar 10 of Y+1
			// finds the copy at Mar 3 of Y; after the swap, the copies are on Mar 10 in both
			// years.
			if (args.Reason == AppointmentChangeReason.DragDrop)
			{	
				dt1 = _selectedApp.DateBegin;
				dt2 = _selectedApp.DateEnd;
				newDate1 = new DateTime(dt1.Year - 1, dt1.Month, dt1.Day, dt1.Hour, dt1.Minute, dt1.Second);
				newDate2 = new DateTime(dt2.Year - 1, dt2.Month, dt2.Day, dt2.Hour, dt2.Minute, dt2.Second);
				// Lets the next selection take a new snapshot.
				appMoved = true;
			}
			Appointment[] ext = MonthlyCalendar.Appointments.Find(newDate1);
			if (!RelocateAppointment(ext, args.Appointment))
			{
				ext = MonthlyCalendar.Appointments.Find(newDate2);
				if (!RelocateAppointment(ext, args.Appointment))
				{
					newDate1 = new DateTime( dt1.Year + 1, dt1.Month, dt1.Day, dt1.Hour, dt1.Minute, dt1.Second);
					newDate2 = new DateTime( dt2.Year + 1, dt2.Month, dt2.Day, dt2.Hour, dt2.Minute, dt2.Second);
					ext = MonthlyCalendar.Appointments.Find(newDate1);
					if (!RelocateAppointment(ext, args.Appointment))
					{
						ext = MonthlyCalendar.Appointments.Find(newDate2);
						RelocateAppointment(ext, args.Appointment);
					}
				}
			}
			Rebuild_SchedEventCollection();
		}

		/// <summary>
		/// Relocate an appointment on it's right year
		/// </summary>
		/// <param name="ext"></param>
		/// <returns></returns>
		private bool RelocateAppointment(Appointment[] ext, Appointment ap)
		{
			bool AppFound  = false;
			// An empty search result changes nothing and returns false, so the caller tries the
			// next date.
			if (ext.Length != 0)
			{
				AppFound = true;
				MonthlyCalendar.Appointments.Remove(ext[0]);
				MonthlyCalendar.Appointments.Remove(ap);
				// The status index comes from the appointment's value, so the re-added pair keeps
				// its status.
				_addAllAppointments(ap.DateBegin, ap.DateEnd, getIndexFromValue(((ExtendedAppointment)ap).Status));
				currentMonth();
			}
			return AppFound;
		}



		private void MonthlyCalendar_SelectionChanged(object sender, AppointmentEventArgs args)
		{
			// The snapshot is taken only once per drag of the same appointment, so later selection
			// events during the move do not overwrite the dates before the move.
			if (((appMoved == true) || (args.Appointment != _selectedSource)) && (args.Appointment != null))
			{
				_selectedApp = args.Appointment.Clone();
				// A different appointment being selected also replaces the snapshot.
				_selectedSource = args.Appointment;
				appMoved = false;
			}
		}

		private void MonthlyCalendar_KeyDown(object sender, KeyEventArgs e)
		{		
			DateTime dt1 = MonthlyCalendar.SelectedDateBegin;
			// Keeps the combo box month in step with keyboard moves. Page Down and Page Up always
			// change the month. Down and Up change it only when the selection start is in a later
			// or earlier month than the one shown, so with March shown and a start in April, Down
			// moves to April. Right changes it when the start is on day 1, and Left when it is on
			// the month's last day.
			switch (e.KeyCode)
			{
				case Keys.Next:
					nextMonth();
					break;
				case Keys.Down:
					if (dt1.Month > (MonthComboBox.SelectedIndex +1))
						nextMonth();
					break;
				case Keys.Prior:
					previousMonth();
					break;
				case Keys.Up:
					if (dt1.Month < (MonthComboBox.SelectedIndex +1))
						previousMonth();
					break;
				case Keys.Right:
					if (dt1.Day == 1)
						nextMonth();
					break;
				case Keys.Left:
					if (dt1.Day == DateTime.DaysInMonth(dt1.Year, dt1.Month))
						previousMonth();
					break;
				case Keys.Delete:
					RemoveEvents();
					break;
			}
		}

		/// <summary>
		/// Sets the value returned by Title.
		/// </summary>
		internal void setTitle(string s)
		{
			this._title = s;
		}

		/// <summary>
		/// Sets the value returned by DefaultContainerSize.
		/// </summary>
		internal void setSize(System.Drawing.Size s)
		{
			this._defSize = s;
		}

		#endregion Methods 

	}
}
