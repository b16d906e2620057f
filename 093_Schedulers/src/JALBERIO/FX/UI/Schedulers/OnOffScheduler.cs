/*
 * Edits a weekly status schedule on a ComponentGo ResourceScheduler, with one row per weekday and
 * an optional eighth holiday row, and provides the event collection it works on. Setting
 * DefaultValue decodes a structured value into WeekEvents, and Gen_AppCollfromEventColl then
 * splits those events per day and draws them as colored appointments. NewValue goes the other way:
 * it merges events with Optimize and encodes each one into a six-field slot of DefSchedVal's type.
 * SchedEventCollection holds the split (DeOptimize), merge (Optimize, Pack) and deduplication
 * steps, and its Clone makes a deep copy through binary serialization. DefSchedVal must be set
 * before NewValue or _exceedLimits is used, because both take their limit from its field count.
 */
namespace JALBERIO.FX.UI.Schedulers
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.Windows.Forms;
	using System.ComponentModel;
	using System.Runtime.Serialization.Formatters.Binary;
	using System.IO;

	using JALBERIO.Common;
	using JALBERIO.Common.Types;

	using ComponentGo.Calendars;
	/// <summary>
	/// Summary description for OnOffScheduler.
	/// </summary>
	public class OnOffScheduler : OccupancyScheduler
	{
    /// <summary>
    /// Last names given to DayNames, kept so that HideHoliday can label the eighth row again when
    /// it re-adds it.
    /// </summary>
    private string[] pDayNames;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if disposing resources</param>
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
		
		
		/// <summary>
		/// Size of The Scheduler
		/// </summary>
		public new System.Drawing.Size Size
		{
			get	{
				return(base.Size);
				}
			set	{            
				// The setter does not read value; it resizes ResSched to the control's current
				// Width and Height.
				ResSched.Size = new System.Drawing.Size(Width, Height);				
				}
		}

		public override bool HideHoliday 
		{
			get	{ return(base.HideHoliday);}
			set	{
				base.HideHoliday = value;                     
					// Hiding removes resource index 7, the eighth row. Showing adds a new row only
					// when exactly seven rows remain, so repeated sets never stack extra rows.
					if (value) {
            if (ResSched.Resources.Count > 7) 
              ResSched.Resources.RemoveAt(7);
					} else if (ResSched.Resources.Count == 7) {
              Resource holiday = new Resource("Resource");
              // The new row keeps its default text unless at least eight day names have been
              // supplied.
              if (pDayNames != null && pDayNames.Length > 7)
                holiday.Text = pDayNames[7];
              ResSched.Resources.Add(holiday);
					}
        }
		}			

    public override string[] DayNames
    {
      set
      {
        pDayNames = value;
        // The setter needs at least eight names and eight resources. Index 7 labels the holiday
        // row, so a seven-row layout (HideHoliday true) makes this line throw.
        ResSched.Resources[0].Text = pDayNames[0];
        ResSched.Resources[1].Text = pDayNames[1];
        ResSched.Resources[2].Text = pDayNames[2];
        ResSched.Resources[3].Text = pDayNames[3];
        ResSched.Resources[4].Text = pDayNames[4];
        ResSched.Resources[5].Text = pDayNames[5];
        ResSched.Resources[6].Text = pDayNames[6];
        ResSched.Resources[7].Text = pDayNames[7];
      }
    }


		/// <summary>
		/// Returns new value from inside the scheduler as a 
    /// fx value type
		/// </summary>
		public override IValue NewValue 
		{		
			get       
			{
        // One row of six values for each field of DefSchedVal, so the field count is the maximum
        // number of events that can be written.
        IValue[][] vals = new IValue[DefSchedVal.Fields.Count][];
				int n ;
				
				for (n=0; n< DefSchedVal.Fields.Count;n++)
					vals[n] = new IValue[6];
				
				n = 0;
				// Merging first lets events with the same begin, end and value share one slot
				// whatever their days. For example, 8:00–12:00 on Monday and on Wednesday becomes
				// a single slot with a two-day mask.
				WeekEvents.Optimize();
				if (WeekEvents.Count >  DefSchedVal.Fields.Count)
				{
					 throw new SchedulerException("The number of events exceed the limits.");
				}
				
				foreach (SchedEvent ev in WeekEvents)
				{               
          int hBegin = ev.dateBegin.Hour;
					int mBegin = ev.dateBegin.Minute;
					int hEnd = ev.dateEnd.Hour;
					int mEnd = ev.dateEnd.Minute;

					// CM-120399: midnight that ends a day has to be written
					// as <day-of-week>, 0:00
					// not as <day-of-week>, 24:00 - there is no 24:00.
          if (ev.dateEnd.Hour == 23 && ev.dateEnd.Second == 59)
					{
						mEnd = 0;
						hEnd = 24;
					}
                    // Slot layout, field 0 to 5: begin hour, begin minute, end hour, end minute,
                    // status value, and the day mask built from the event's day list.
                    vals[n][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[0].CreateValue(hBegin);
                    vals[n][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[1].CreateValue(mBegin);
                    vals[n][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[2].CreateValue(hEnd);
                    vals[n][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[3].CreateValue(mEnd);
                    vals[n][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[4].CreateValue(ev.Value);
                    vals[n][5] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[5].CreateValue(WOCompiler.CalcDayMask(ev.IdArray));
					n++;
          if (n > DefSchedVal.Fields.Count)
            return null;
				}

        // Unused slots are filled with status 255 and day mask 0, which IsEventNull treats as
        // empty, so they are skipped when the value is read back.
        for (; n < DefSchedVal.Fields.Count; n++)
        {
          vals[n][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[0].CreateValue(0);
          vals[n][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[1].CreateValue(0);
          vals[n][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[2].CreateValue(0);
          vals[n][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[3].CreateValue(0);
          vals[n][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[4].CreateValue(255);
          vals[n][5] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[n]).Fields[5].CreateValue(0);
        }

        IValue sv; 
				// The filled rows are wrapped with the struct type, and that type's CreateValue
				// builds the returned value.
				object obj = new CSchedulerValues(DefSchedVal.Type, vals);

			  sv = DefSchedVal.Type.CreateValue(obj);
				return sv;
			}   
			}
		
		public override IValue DefaultValue 
		{
			get { return DefSchedVal; }
			set
			{
				// Anything that checkType rejects ends in the InvalidCastException at the bottom,
				// and the current schedule is left untouched.
				if (WOCompiler.checkType(value.Type))
				{
					// Type is checked against 40060 and 40061
					DefSchedVal = (JALBERIO.Common.Types.IStructValue)value;
					SchedEventCollection WEventCollTmp = new SchedEventCollection();
					ArrayList listDWeek = new ArrayList();
					
					// Gets the value defaultType
					if (DefSchedVal != null)
					{
						// The type ID alone decides whether the eighth row is shown. Only this ID
						// hides it.
						if (((IType)DefSchedVal.Type).ID == "SNVT_40061")
						{
							this.HideHoliday = true;  
						}
						else
						{
							this.HideHoliday = false;
						}
						// WeekEvents is rebuilt from scratch, so events from an earlier value do
						// not survive.
						WeekEvents.Clear();
						foreach(IStructValue Event in DefSchedVal.Fields)
						{
							if (IsEventNull(Event) != true)
							{
								JALBERIO.Common.Types.INumericValue hb = (JALBERIO.Common.Types.INumericValue)(Event as IStructValue).Fields[0];
								JALBERIO.Common.Types.INumericValue mb = (JALBERIO.Common.Types.INumericValue)(Event as IStructValue).Fields[1];
								JALBERIO.Common.Types.INumericValue he = (JALBERIO.Common.Types.INumericValue)(Event as IStructValue).Fields[2];
								JALBERIO.Common.Types.INumericValue me = (JALBERIO.Common.Types.INumericValue)(Event as IStructValue).Fields[3];
								JALBERIO.Common.Types.IEnumValue val = (JALBERIO.Common.Types.IEnumValue)(Event as IStructValue).Fields[4];
								JALBERIO.Common.Types.IEnumValue dw = (JALBERIO.Common.Types.IEnumValue) (Event as IStructValue).Fields[5];
								try
								{
									// Every event is placed on ResSched's first displayed date,
									// and only its hours and minutes carry meaning. Its days come
									// from the mask in field 5.
									DateTime dateB = WOCompiler.GetTime(ResSched.FirstDateTime.Year, ResSched.FirstDateTime.Month, ResSched.FirstDateTime.Day, (Int32) hb.ToNumeric(), (Int32) mb.ToNumeric());
									DateTime datee = WOCompiler.GetTime(ResSched.FirstDateTime.Year, ResSched.FirstDateTime.Month, ResSched.FirstDateTime.Day, (Int32) he.ToNumeric(), (Int32) me.ToNumeric());
									listDWeek = WOCompiler.DeCalcDayMask(dw.ToNumeric());
									int status = val.ToNumeric();
									// An event is kept only if its status appears in ResValue and
									// is nonzero. An exception while converting a field drops just
									// that event, through the empty catch.
									if (isValidStatus(status)) 
										{
										SchedEvent ev = new SchedEvent(dateB, datee, status, listDWeek);
										if(ev.Value != 0 )
                      WeekEvents.Add(ev);
										}
								}
								catch {}
							}
						}
					}			
				
					// Deletes appointments and generates new appointments
      		ResSched.Appointments.Clear();			
					// Rebuilds the grid and appointments from a copy of WeekEvents, then moves the
					// selection to 0:00–1:00 on 1 January 2000 and scrolls to it.
					Gen_AppCollfromEventColl((SchedEventCollection)WeekEvents.Clone(), ResSched, groupGrid, true);
          groupGrid.CheckDiag();
					ResSched.SelectedDateBegin = new DateTime(2000, 1, 1, 0, 0, 0);
					ResSched.SelectedDateEnd = new DateTime(2000, 1, 1, 1, 0, 0);
					ResSched.EnsureSelectionVisible(); 
				}
				else throw new InvalidCastException("Valid types for On-Off Scheduler are 40060 and 40061");
			}
		}
				
		/// <summary>
		/// Generates the appointments from the event collection.
		/// </summary>
		/// <param name="EveColl">The event collection.</param>
		/// <param name="ResSched">The resource scheduler.</param>
		/// <param name="GGrid">The group grid.</param>
    /// <param name="IsWeekView"></param>
		internal override void Gen_AppCollfromEventColl(SchedEventCollection EveColl, ResourceScheduler ResSched, GroupGrid GGrid, bool IsWeekView)
		{
			// Works on a per-day copy, so an event on days [1,3] becomes two appointments, one in
			// row 1 and one in row 3.
			SchedEventCollection ecTmp = EveColl.DeOptimize();
			GGrid.Clear();
			ExtendedAppointment ap;
      int found;
			int i = 0;
			foreach (SchedEvent ev in ecTmp)
			{
				ap = new ExtendedAppointment(ev.dateBegin, ev.dateEnd, ev.Value, ResSched.MinDate);
				ap.ResourceIndex = (int) ev.IdArray[0];
				ap.BusyColor = Color.Navy;
				found = 0;
				ap.Status = ev.Value;
				// found ends as the index of the first ResValue entry equal to the event value, or
				// as ResValue.Length when there is none.
				foreach(int j in ResValue)
				{
					if (ResValue[found] == ev.Value) 
					{
						break;
					}
					else
						found++;
				}
				// Events whose status has no entry in ResStatus are not drawn, and their rows are
				// not checked in the group grid.
				if( found < ResStatus.Length)
				{		
					ap.BackColor = ResColor[found];
					ap.Text = ResStatus[found];
					ResSched.Appointments.Add(ap); 
					ap.EnsureVisible();
					GGrid.SetCheckedOnRow(ap.ResourceIndex, ev.IdArray);
				}   
			}
		}


		/// <summary>
		/// The lines.
		/// </summary>
		public override int Lines 
		{
			// Fixed at eight rows: seven weekdays plus the holiday row. Assigning any other value
			// still stores 8.
			get { return 8; }
			set { base.Lines = 8; }
		}
			 
		/// <summary>
		/// Simulate the addition of an event.
		/// </summary>
		/// <param name="ap">The appointment</param>
		/// <returns>The event collection</returns> 
		protected internal override SchedEventCollection _simulateAddEvent(ExtendedAppointment ap)
		{
			SchedEventCollection ev = base._simulateAddEvent(ap);
			// Merges events that share times and value after the simulated addition, so that
			// _exceedLimits counts slots the same way NewValue would.
			ev.Optimize();
			return ev;
		}

		/// <summary>
		/// Controls if the constraints values are exceeded
		/// </summary>
		/// <param name="ap">The appointment</param>
		/// <param name="EvCol">The event collection</param>
		/// <returns>A string log with the notes</returns> 
		protected override string _exceedLimits(ExtendedAppointment ap, SchedEventCollection EvCol)
		{
			// An empty result means no limit is exceeded. For example, with 10 fields and 11
			// events the result is "- the events are 11".
			string msg = "";
			// Number of events
			if (EvCol.Count > DefSchedVal.Fields.Count)
				msg = "- the events are " + EvCol.Count;
			return msg;
		}

		/// <summary>
		/// Generates a collection of event from the collection of appointments.
		/// </summary>
		/// <param name="ResSched">The resource scheduler.</param>
		/// <param name="EveColl">The event collection.</param>
		protected internal override void Gen_EventCollfromAppColl(ResourceScheduler ResSched, SchedEventCollection EveColl)
		{
			base.Gen_EventCollfromAppColl(ResSched, EveColl);
			// Optimize merges the events the base method produced, so the collection is in the
			// same merged form that NewValue encodes.
			EveColl.Optimize();
		}

		/// <summary>
		/// Redraws the appointments.
		/// </summary>
		/// <param name="EventColl">The event collection.</param>
		/// <param name="ResSched">The resource scheduler.</param>
		/// <param name="GGrid">The group grid.</param>
		internal override void RedrawAppointments(SchedEventCollection EventColl, 
			ResourceScheduler ResSched, GroupGrid GGrid)
		{
			SchedEventCollection ecTmp = EventColl.DeOptimize();
			ResSched.Appointments.Clear();
			int found;
			int count = 0;
			// Rows are processed in order, stopping at the first null group or after Lines groups.
			// Unlike Gen_AppCollfromEventColl, every event is drawn here without a check against
			// ResStatus.
			ArrayList[] list = GroupSchedEvent(ecTmp);
			for(int i = 0; i < Lines && list[i] != null; count++, i++)
			{
				foreach (SchedEvent ev in list[i])
				{
					ExtendedAppointment ap = new ExtendedAppointment(ev.dateBegin, ev.dateEnd, ev.Value, ResSched.MinDate);
					ap.ResourceIndex = (int) ev.IdArray[0];
					ap.BusyColor = Color.Navy;
					found = 0;
					ap.Status = ev.Value;
					foreach(int j in ResValue)
					{
						if (ResValue[found] == ev.Value) 
						{
							break;
						}
						else
							found++;
					}
					ap.BackColor = ResColor[found];
					ap.Text = ResStatus[found];
					ResSched.Appointments.Add(ap); 
					ap.EnsureVisible();
				}
			}
		}
  
		/// <summary>
		/// Checks if the event is null
		/// </summary>
		/// <param name="Event">Input event</param>
		/// <returns>A boolean value</returns> 
		private bool IsEventNull(IValue Event)
		{
			bool nullVal = false;
			// A slot counts as empty if its first field is not numeric, if its status is 255, or
			// if its day mask is 0. These are the markers NewValue writes into padding slots.
			if (((Event as IStructValue).Fields[0] as JALBERIO.Common.Types.INumericValue) == null)
			{
				nullVal = true;
			}
			else
			{
				JALBERIO.Common.Types.INumericValue hourb = (JALBERIO.Common.Types.INumericValue)(Event as IStructValue).Fields[0];
				JALBERIO.Common.Types.INumericValue minutb = (JALBERIO.Common.Types.INumericValue)(Event as IStructValue).Fields[1];
				JALBERIO.Common.Types.INumericValue houre = (JALBERIO.Common.Types.INumericValue)(Event as IStructValue).Fields[2];
				JALBERIO.Common.Types.INumericValue minute = (JALBERIO.Common.Types.INumericValue)(Event as IStructValue).Fields[3];
				JALBERIO.Common.Types.IEnumValue val = (JALBERIO.Common.Types.IEnumValue)(Event as IStructValue).Fields[4];
				JALBERIO.Common.Types.IEnumValue day = (JALBERIO.Common.Types.IEnumValue)(Event as IStructValue).Fields[5];
				if((val.ToNumeric() == 255) || (day.ToNumeric() == 0))
					nullVal = true;
			}
			return nullVal;
		}

		/// <summary>
		/// Checks if the event is a valid one
		/// </summary>
		/// <param name="n"></param>
		/// <returns>The input value</returns> 
		private bool isValidStatus (int n)
		{
			// Linear search; the result is true exactly when n appears somewhere in ResValue.
			for (int i = 0; i < ResValue.Length; i++)
			{
				if (ResValue[i] == n)
					return true; 
			}
			return false;
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentGo.Calendars.Resource resource64 = new 
				ComponentGo.Calendars.Resource("Resource");
			ComponentGo.Calendars.Resource resource65 = new 
				ComponentGo.Calendars.Resource("Resource");
			ComponentGo.Calendars.Resource resource66 = new 
				ComponentGo.Calendars.Resource("Resource");
			ComponentGo.Calendars.Resource resource67 = new 
				ComponentGo.Calendars.Resource("Resource");
			ComponentGo.Calendars.Resource resource68 = new 
				ComponentGo.Calendars.Resource("Resource");
      ComponentGo.Calendars.Resource resource69 = new 
        ComponentGo.Calendars.Resource("Resource");
      ComponentGo.Calendars.Resource resource70 = new 
        ComponentGo.Calendars.Resource("Resource");
      ComponentGo.Calendars.Resource resource71 = new 
        ComponentGo.Calendars.Resource("Resource");

			ResSched.CellWidth = 12;
			ResSched.Location = new System.Drawing.Point(0, 0);
			ResSched.Name = "ResSched";
			ResSched.PrintingMode = ComponentGo.Calendars.PrintingMode.Expand;
			ResSched.Resources.AddRange(new ComponentGo.Calendars.Resource[] {
                                                                           resource64,
                                                                           resource65,
                                                                           resource66,
                                                                           resource67,
                                                                           resource68,
                                                                           resource69,
                                                                           resource70,
                                                                           resource71});
			ResSched.ResourceWidth = 100;
			ResSched.RightToLeft = System.Windows.Forms.RightToLeft.No;
			ResSched.RowHeight = 20;
			ResSched.Size = new System.Drawing.Size(676, 207);
			ResSched.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ResSched_KeyDown);
			ResSched.AppointmentChanged += new ComponentGo.Calendars.AppointmentEventHandler(this.ResSched_AppointmentChanged);
			Lines = 8;
			Name = "OnOffScheduler";
			Size = new System.Drawing.Size(804, 210);
			this.SizeChanged += new EventHandler(uc_SizeChanged);
			
			}

		#endregion

		#region Events Handlers
		/// <summary>
		/// Cell width is the width left after the resource column, divided by TimeCellNumber,
		/// rounded and kept at 5 or more. Row height shares the height minus 50 among eight rows;
		/// for example, a height of 210 gives (210 − 50) / 8 = 20.
		/// </summary>
		protected override void uc_SizeChanged(object sender, EventArgs e)
		{
			int WidthC = this.ClientSize.Width;
			int HeightC = this.ClientSize.Height;
			double calccellWidth = (WidthC - ResSched.ResourceWidth)/TimeCellNumber;
			int newCellWidth = (int) Math.Round(calccellWidth,0);
			if(newCellWidth < 5 )
				newCellWidth = 5;
			int newRowHeight = (int) Math.Round((HeightC -50)/8.0, 0);
			ResSched.CellWidth = newCellWidth; 
			ResSched.RowHeight = newRowHeight;
			// ResSched is then sized to fit the cells exactly, which can differ slightly from the
			// client area because of rounding and the minimum width.
			ResSched.Size = new Size(newCellWidth*TimeCellNumber
				+ ResSched.ResourceWidth,newRowHeight*8 + 50);
			ResSched.Refresh();
		}
		/// <summary>
		/// Delete an event when delete key is pressed
		/// </summary>
		/// <param name="sender">Object</param>
		/// <param name="e">Key arguments</param>
		private void ResSched_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// Only the Delete key is handled. Every other key passes through unchanged.
			if(e.KeyCode == System.Windows.Forms.Keys.Delete)
				RemoveEvents();
		}

		/// <summary>
		/// Handles a change of an appointment
		/// </summary>
		/// <param name="sender">Object</param>
		/// <param name="args">Event arguments</param>
		private void ResSched_AppointmentChanged(object sender, AppointmentEventArgs args)
		{
			SchedEventCollection ecTmp = (SchedEventCollection)WeekEvents.Clone();
		}
		#endregion


		/// <summary>
		/// Initializes the colors
		/// </summary>
		protected override void InitColors()
		{
			ResColor = new Color[ResValue.Length];
			for(int i = 0; i < ResValue.Length; i++) 
			{
				int j = ResValue[i];
				// Status 1 is always light blue. Other colors come from the packed ARGB value i ×
				// 255 with alpha forced to 255: index 0 gives opaque black and index 1 gives
				// opaque pure blue.
				if (j == 1)
					ResColor[i] = Color.LightBlue;
				else
					ResColor[i] = Color.FromArgb(255, Color.FromArgb(i * 255));
			}
		}
    
	}
    
	#region SchedEventCollection
  /// <summary>
  /// Serializable so that Clone can copy through BinaryFormatter. SchedEvent has to be serializable
  /// as well.
  /// </summary>
  [Serializable()]
    public class SchedEventCollection : CollectionBase, System.ICloneable
    {
        /// <summary>
        /// Largest gap between one event's end and the next event's begin that Pack still merges.
        /// Zero means only touching or overlapping events are joined.
        /// </summary>
        private System.TimeSpan _distance;
        
        internal SchedEventCollection()  
        { 
          _distance = new TimeSpan(0, 0, 0, 0); 
        }

        internal SchedEventCollection(TimeSpan ts) 
        { 
          _distance = ts; 
        }

        #region Methods

        /// <summary>
        /// Provides new event to add at the nd of the collection
        /// </summary>
        /// <param name="se"></param>
        /// <returns></returns>
        public int Add(SchedEvent se) 
        {
            return (List.Add(se));
        }

        public bool Contains(SchedEvent se) 
        {
            return(List.Contains(se));        
        }

        public int IndexOf(SchedEvent se)
        {
            return(List.IndexOf(se));        
        }

        public void Insert(int index, SchedEvent se)
        {
            List.Insert(index, se);
        }

        public void Remove(SchedEvent se)
        {
            List.Remove(se);
        }

		public SchedEvent this[int index]
		{
			get
			{
				return(SchedEvent)List[index];
			}
			set
			{
				List[index] = value;
            }
		}
		#endregion

		#region Internal Methods
		/// <summary>
		/// CollectionBase calls this on Add, Insert and indexer set, so any element that is not a
		/// SchedEvent is rejected with an ArgumentException.
		/// </summary>
		protected override void OnValidate(object value)
		{
			if (!(value is SchedEvent))
				throw new ArgumentException("Incorrect type of data.");
		}

		/// <summary>
		/// Sorts in place using SchedEvent's own comparison. Pack depends on this order, because it
		/// compares only neighbours.
		/// </summary>
		internal void SortList()
		{
			// Default IComparable
            InnerList.Sort();
		}

		/// <summary>
		/// Merges adjacent events with the same value and days
		/// </summary>
		/// <returns>True if events were merged</returns>
		internal bool Pack()
		{
			bool packed = false;
			// Neighbours are merged when the gap is within _distance and both value and day list
			// match. The end becomes the later of the two, and the recursive call rescans after
			// each removal.
			for(int i = 0; i < Count - 1; i++)
			{
				SchedEvent current = this[i];
				SchedEvent next = this[i + 1];
				TimeSpan gap = next.dateBegin - current.dateEnd;
				if (gap <= _distance
					&& next.Value == current.Value
					&& _arrayEquals(current.IdArray, next.IdArray))
				{
					packed = true;
					if (current.dateEnd < next.dateEnd)
						current.dateEnd = next.dateEnd;
					Remove(next);
					Pack();
				}
			}
			return packed;
		}

		/// <summary>
		/// Splits every event into one event per day
		/// </summary>
		/// <returns>The split event collection</returns>
		internal SchedEventCollection DeOptimize()
		{
			// The reverse of Optimize: each day in an event's list gets its own copy with the same
			// times and value. For example, [1,3,5] yields three single-day events.
			SchedEventCollection result = new SchedEventCollection(new TimeSpan(0, 0, 0, 0));
			for(int i = 0; i < Count; i++)
			{
				SchedEvent ev = this[i];
				foreach(int day in ev.IdArray)
				{
					ArrayList days = new ArrayList();
					days.Add(day);
					SchedEvent single = new SchedEvent(ev.dateBegin, ev.dateEnd, ev.Value, days);
					result.Add(single);
				}
			}
			return result;
		}

        /// <summary>
        /// True if an event on the given day ends at midnight
        /// </summary>
        /// <param name="day"></param>
        /// <returns>Bool</returns>
        public bool IsDayEndingAtMidnigth(int day)
        {
            foreach(SchedEvent ev in this)
            {
                // Any event on that day whose end has seconds 59 counts, matching the 23:xx:59
                // end-of-day marker that NewValue turns into 24:00.
                if(ev.IdArray.Contains(day)==true)
                {
                    if(ev.dateEnd.Second == 59)
                        return true;
                }                
            }
        return false;
        }
        			
		internal bool Optimize()
		{
			bool Opt = false;
			for(int i = 0; i < Count - 1; i++)
			{
				SchedEvent first = this[i]; 
				for(int j = i + 1; j < Count; j++)
				{
					SchedEvent second = this[j];
					// Events with identical begin, end and value are merged into the earlier one
					// by joining and sorting their day lists. The recursive call restarts the scan
					// after each removal, and Opt reports whether anything was merged.
					if ((second.dateEnd == first.dateEnd)
						&& (second.dateBegin == first.dateBegin)
						&& (second.Value == first.Value))
					{
						Opt = true;
						first.IdArray.AddRange(second.IdArray);
						first.IdArray.Sort();
						Remove(second);	
						Optimize();					
					}
				}
			} 
			return Opt;
		}

		/// <summary>
		/// Remove the events with no time relevance
		/// </summary>
		internal void RemoveFakeEvents()
		{
		  if(Count<=1)  return;

			for(int i = 0; i < Count - 1; i++ )
				{
					SchedEvent firstEv = this[i];
					
          for(int j = i+1; j< Count; j++)
						{
							SchedEvent secondEv = this[j];
							// Drops a later event that matches an earlier one in day, month, time
							// to the second, value and day list. The year is not compared.
							if(firstEv.dateBegin.Day == secondEv.dateBegin.Day
							   && firstEv.dateBegin.Month == secondEv.dateBegin.Month
							   && firstEv.dateBegin.Hour == secondEv.dateBegin.Hour
							   && firstEv.dateBegin.Minute == secondEv.dateBegin.Minute
							   && firstEv.dateBegin.Second == secondEv.dateBegin.Second
							   && firstEv.dateEnd.Day == secondEv.dateEnd.Day
							   && firstEv.dateEnd.Month == secondEv.dateEnd.Month
							   && firstEv.dateEnd.Hour == secondEv.dateEnd.Hour
							   && firstEv.dateEnd.Minute == secondEv.dateEnd.Minute
							   && firstEv.dateEnd.Second == secondEv.dateEnd.Second
							   && secondEv.Value == firstEv.Value
							   && _arrayEquals(firstEv.IdArray, secondEv.IdArray) == true)
								Remove(secondEv);
							
						}
				}
		}
		
		/// <summary>
		/// True if the event collection has events in the input group
		/// </summary>
		/// <param name="gr">Input group </param>
		/// <returns>Bool</returns>
		internal bool ContainsEventsInGroups(int gr)
		{
			foreach(SchedEvent ev in this)
			{
				// Group numbers stored in events are one higher than gr, so gr = 0 matches events
				// with Group 1.
				if(ev.Group == gr + 1)
					return true;
			}
			return false;
		}
		
		private bool _arrayEquals(ArrayList a1, ArrayList a2)
		{
			// Order-sensitive element-by-element comparison of int lists, so [1,3] and [3,1] are
			// not equal. Optimize sorts its merged lists, which keeps those comparable.
			int len = a1.Count;
			if(len != a2.Count)
				return false;
			
			for(int i = 0; i < len; i++)
			{
				int o1 = (int) a1[i];
				int o2 = (int) a2[i];
				
				if (o1 != o2) return false;
			}
			return true;
		}

		#region ICloneable Members

		public object Clone()
		{
			// A serialize-and-deserialize round trip through memory, so the copy shares no
			// SchedEvent or day-list objects with this collection, and _distance is copied along
			// with it.
			BinaryFormatter bin = new BinaryFormatter();
			MemoryStream memStr = new MemoryStream(1000);
			bin.Serialize(memStr, this);
			// The stream must be rewound to the start before Deserialize can read back what
			// Serialize wrote.
			memStr.Seek(0, System.IO.SeekOrigin.Begin);
			SchedEventCollection schedCoell = (SchedEventCollection)bin.Deserialize(memStr);
			return schedCoell;
		}
		#endregion
		#endregion
	}
	#endregion
}
