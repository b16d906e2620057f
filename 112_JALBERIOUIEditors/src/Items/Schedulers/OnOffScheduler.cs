/*
 * Provides a weekly on/off schedule editor built on the occupancy scheduler, with one calendar row
 * per day and an eighth row that can be hidden. Setting `DefaultValue` loads the events of a
 * struct value into `WeekEvents` and redraws them as appointments. Reading `NewValue` packs
 * `WeekEvents` back into a struct value of the same type. Event collections are optimized, which
 * merges events, before they are counted or stored. They are de-optimized, which expands them,
 * before they are drawn as per-row appointments. Colours and labels for each status come from the
 * `ResValue`, `ResColor` and `ResStatus` arrays, matched by index.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Resources;

using JALBERIO.Common.Types;

using ComponentGo.Calendars;


namespace JALBERIO.UI.Editors.Items.Schedulers
{
	public class OnOffScheduler : OccupancyScheduler 
	{
		#region Fields
			/// <summary>
			/// Row labels kept by `DayNames`; entry 7 labels the eighth row when `HideHoliday`
			/// restores it.
			/// </summary>
			private string[] pDayNames;
			/// <summary> 
			/// Required designer variable.
			/// </summary>
			private System.ComponentModel.Container components = null;

		#endregion Fields
		#region Constructors
		
		#endregion Constructors

		#region Methods
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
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
		#endregion

		#region Properties
        public new System.Drawing.Size Size
        {
            get
            {
                return base.Size;
            }
            set
            {
                // The assigned value is not used; the inner scheduler is sized to the control's
                // current `Width` and `Height`.
                ResSched.Size = new System.Drawing.Size(Width, Height);
            }
        }

        public override bool HideHoliday
		{
			get
			{
                return base.HideHoliday;
			}
			set
			{
                base.HideHoliday = value;
				 // Hiding removes resource row 7. Showing adds a new row only when exactly seven
				 // rows remain, so repeated sets do not add or remove more than one row.
				 if(value && ResSched.Resources.Count > 7)
				 {
					 ResSched.Resources.RemoveAt(7);
				 }
				 else if(!value && ResSched.Resources.Count == 7)
				 {
					 ComponentGo.Calendars.Resource holiday = new ComponentGo.Calendars.Resource("Resource");
					 if(pDayNames != null && pDayNames.Length > 7)
						 holiday.Text = pDayNames[7];
					 ResSched.Resources.Add(holiday);
				 }
			} 
		}

		public override string[] DayNames
		{
			set
			{
				// Expects at least eight names and eight resource rows, because rows 0 to 7 are
				// labelled by index.
				pDayNames = value;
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

		public override IValue NewValue
		{
			get
			{
				//Calcolo del Valore di WeekEvents
				IStructType SType = DefSchedVal.Type as IStructType;

				// One slot of six values per event field of the default value: begin hour, begin
				// minute, end hour, end minute, status and day mask.
				IValue[][] fs = new IValue[DefSchedVal.Fields.Count][];
				for (int i = 0; i < DefSchedVal.Fields.Count; i++)
					fs[i] = new IValue[6];

				int count = 0;
				// Optimizing first merges events, so the limit check counts the stored slots and
				// not the drawn appointments.
				WeekEvents.Optimize();
				if (WeekEvents.Count > DefSchedVal.Fields.Count)
					throw new SchedulerException ( "The number of events exceed the limits." );

			
				foreach (SchedEvent Event in WeekEvents)
				{
					int BeginHour = Event.dateBegin.Hour;
					int BeginMinute = Event.dateBegin.Minute;
					int EndHour = Event.dateEnd.Hour;
					int EndMinute = Event.dateEnd.Minute;

					// An end at 23 hours with 59 seconds is written as 24:00. For example, an
					// event ending at 23:59:59 is stored with end hour 24 and end minute 0.
					if ((Event.dateEnd.Hour == 23) && (Event.dateEnd.Second == 59))
					{
						EndMinute = 0;
						EndHour = 24;
					}
				 
					fs[count][0] = ((IStructType)SType.Fields[count]).Fields[0].CreateValue(BeginHour);
					fs[count][1] = ((IStructType)SType.Fields[count]).Fields[1].CreateValue(BeginMinute);
					fs[count][2] = ((IStructType)SType.Fields[count]).Fields[2].CreateValue(EndHour);
					fs[count][3] = ((IStructType)SType.Fields[count]).Fields[3].CreateValue(EndMinute);						
					fs[count][4] = ((IStructType)SType.Fields[count]).Fields[4].CreateValue(Event.Value);
					// The event's day ID list is turned into a single day mask value.
					fs[count][5] = ((IStructType)SType.Fields[count]).Fields[5].CreateValue(WOCompiler.CalcDayMask(Event.IdArray));
					count++;
					if (count > DefSchedVal.Fields.Count)
						return null;
				}

				//compilatzione finale
				for (; count < DefSchedVal.Fields.Count; count++)
				{
					// Unused slots are filled with zero times, status 255 and day mask 0;
					// `IsEventNull` treats such a slot as empty when it is loaded again.
					fs[count][0] = ((IStructType)SType.Fields[count]).Fields[0].CreateValue(0);
					fs[count][1] = ((IStructType)SType.Fields[count]).Fields[1].CreateValue(0);
					fs[count][2] = ((IStructType)SType.Fields[count]).Fields[2].CreateValue(0);
					fs[count][3] = ((IStructType)SType.Fields[count]).Fields[3].CreateValue(0);
					fs[count][4] = ((IStructType)SType.Fields[count]).Fields[4].CreateValue(255);
					fs[count][5] = ((IStructType)SType.Fields[count]).Fields[5].CreateValue(0);
				}

				Object vv = new CSchedulerValues( DefSchedVal.Type as IStructType, fs);
				IValue rtv = DefSchedVal.Type.CreateValue(vv);
				return rtv;
			}
		}

		public override IValue DefaultValue
		{
			get
			{
				return DefSchedVal;
			}
			set
			{
				// The value's type must pass `checkType` before anything is replaced.
				if (!WOCompiler.checkType(value.Type))
					throw new System.InvalidCastException("Valid types for On-Off Scheduler are 40060 and 40061");
					
				DefSchedVal =  (IStructValue)value;
				SchedEventCollection tmpEvents = new SchedEventCollection();

				ArrayList dayCode;
				dayCode = new ArrayList();

				if (DefSchedVal != null)
				{
					// Type SNVT_40061 hides the eighth row; any other accepted type shows it.
					if (DefSchedVal.Type.ID == "SNVT_40061")
					{
						this.HideHoliday = true;
					}
					else
					{
						this.HideHoliday = false;
					}
					this.WeekEvents.Clear();

					//caricamento di weekevents partendo da DefSchedVal
					foreach ( IValue v in DefSchedVal.Fields )
					{
						IStructValue Event = v as IStructValue;
						// Empty slots are skipped. Each remaining slot becomes an event on the
						// scheduler's first date, with its day mask decoded into a list of day
						// codes.
						if (!IsEventNull(Event))
						{
							INumericValue BeginHour = (INumericValue) Event.Fields[0];
							INumericValue BeginMinute = (INumericValue)Event.Fields[1];
							INumericValue EndHour = (INumericValue)Event.Fields[2];
							INumericValue EndMinute = (INumericValue)Event.Fields[3];
							IEnumValue Status = (IEnumValue)Event.Fields[4];
							IEnumValue DayMask = (IEnumValue)Event.Fields[5];
							DateTime sDate;
							DateTime eDate;
							int idStatus;
							SchedEvent schedEvent;

							try
							{
								sDate = WOCompiler.GetTime( this.ResSched.FirstDateTime.Year, this.ResSched.FirstDateTime.Month, 
									this.ResSched.FirstDateTime.Day, (int)BeginHour.ToNumeric(), (int)BeginMinute.ToNumeric());
								eDate = WOCompiler.GetTime( this.ResSched.FirstDateTime.Year, this.ResSched.FirstDateTime.Month, 
									this.ResSched.FirstDateTime.Day,   (int)EndHour.ToNumeric(), (int)EndMinute.ToNumeric());
								dayCode = WOCompiler.DeCalcDayMask(DayMask.ToNumeric());

								idStatus = (int)Status.ToNumeric();
								// Events are kept only when their status is listed in `ResValue`
								// and their value is non-zero.
								if (this.isValidStatus(idStatus))
								{
									schedEvent = new SchedEvent (sDate, eDate, idStatus, dayCode );
									// Any exception while reading a slot drops that slot and keeps
									// loading the others.
									if(schedEvent.Value != 0)
										WeekEvents.Add (schedEvent);
								}
							}
							catch {}
						}							
					}
				}
			

				this.ResSched.Appointments.Clear();
            
				// A clone is drawn so that de-optimizing for display does not change `WeekEvents`.
				Gen_AppCollfromEventColl((SchedEventCollection)WeekEvents.Clone(), this.ResSched, this.groupGrid, true);
				this.groupGrid.CheckDiag();
				// Selects 00:00 to 01:00 on 2000-01-01 and scrolls it into view.
				this.ResSched.SelectedDateBegin = new DateTime(2000, 1, 1, 0, 0, 0);
				this.ResSched.SelectedDateEnd = new DateTime(2000, 1, 1, 1, 0, 0);
				this.ResSched.EnsureSelectionVisible();
				return;
			}
		}

		#endregion


		internal override void Gen_AppCollfromEventColl(SchedEventCollection EveColl, ResourceScheduler ResSched, GroupGrid GGrid, bool IsWeekView)
		{
			// Each expanded event becomes one appointment pinned to `MinDate`, in the row given by
			// its first ID.
			SchedEventCollection optEveColl = EveColl.DeOptimize();

			GGrid.Clear();
			ExtendedAppointment App;
			foreach(SchedEvent Event in optEveColl)
			{
				App = new ExtendedAppointment(Event.dateBegin,
					Event.dateEnd, 
					Event.Value, ResSched.MinDate);
				App.ResourceIndex = (int)Event.IdArray[0];			
				App.BusyColor = Color.Navy;

				int index_status = 0;
                App.Status = Event.Value;
				// Finds the index of the event's value in `ResValue`. When there is no match, the
				// index ends equal to `ResValue.Length`.
				foreach (int value in this.ResValue)
				{
					if (this.ResValue[index_status] == Event.Value)
						break;
					else
						index_status++;
				}

				// Only a status with a label in `ResStatus` is drawn and has its row checked in
				// the group grid; others are left out of the display.
				if(index_status < this.ResStatus.Length)
				{
					App.BackColor = ResColor[index_status];
					App.Text = this.ResStatus[index_status];
					ResSched.Appointments.Add(App);
					App.EnsureVisible();
                    GGrid.SetCheckedOnRow(App.ResourceIndex, Event.IdArray);
				}
			}
		}

		public override int Lines
		{
			get
			{
				// The row count is fixed at 8, and the setter ignores the value it is given.
				return 8;
			}
			set
			{
				base.Lines = 8;
			}
		}

		protected internal override SchedEventCollection _simulateAddEvent(ExtendedAppointment ap)
		{
			SchedEventCollection _tmpEventCol = base._simulateAddEvent(ap);
			// Optimizing the simulated result lets `_exceedLimits` compare merged events against
			// the number of slots.
			_tmpEventCol.Optimize();
			return _tmpEventCol;
		}

		protected override string _exceedLimits(ExtendedAppointment ap, SchedEventCollection EvCol)
		{
			string output = string.Empty;

			// An empty string means the events fit; otherwise the message gives the event count.
			if(EvCol.Count > DefSchedVal.Fields.Count)
				output = "- the events are " + EvCol.Count;

			return output;
		}

		protected internal override void Gen_EventCollfromAppColl(ResourceScheduler ResSched, SchedEventCollection EveColl)
		{
			base.Gen_EventCollfromAppColl(ResSched, EveColl);
			// Keeps `WeekEvents` in merged form after it is rebuilt from the appointments.
			EveColl.Optimize();
		}

		internal override void RedrawAppointments(SchedEventCollection EventColl, ResourceScheduler ResSched, GroupGrid GGrid)
		{
			SchedEventCollection optEveColl = EventColl.DeOptimize();
			ResSched.Appointments.Clear();
			int iter = 0;
			int resCount = 0;
			// Groups are drawn in order, up to eight, stopping at the first null group.
			ArrayList[] Group = this.GroupSchedEvent(optEveColl);
			//gestione colori e titoli
			for (iter = 0; iter < 8 && Group[iter] != null; iter ++)
			{

				foreach (SchedEvent Event in Group[iter])
				{
					ExtendedAppointment App = new ExtendedAppointment(Event.dateBegin,
						Event.dateEnd, 
						Event.Value, ResSched.MinDate);
					App.ResourceIndex = (int)Event.IdArray[0];			
					App.BusyColor = Color.Navy;

					int index_status = 0;
					App.Status = Event.Value;
					// Same status lookup as in `Gen_AppCollfromEventColl`, but here every event is
					// drawn without checking the lookup result.
					foreach (int value in this.ResValue)
					{
						if (this.ResValue[index_status] == Event.Value)
							break;
						else
							index_status++;
					}

					App.BackColor = ResColor[index_status];
					App.Text = this.ResStatus[index_status];
					ResSched.Appointments.Add(App);
					App.EnsureVisible();
				}
				resCount++;
			}
		}

		
		#region private

		private bool IsEventNull(IValue Event)
		{
			bool rs = false;
			// A slot whose first field is null counts as empty.
			if ( (INumericValue)((IStructValue)Event).Fields[0] == null)
			{
				rs = true;
			}
			else
			{
				INumericValue BeginHour = (INumericValue)((IStructValue)Event).Fields[0];
				INumericValue BeginMinute = (INumericValue)((IStructValue)Event).Fields[1];
				INumericValue EndHour = (INumericValue)((IStructValue)Event).Fields[2];
				INumericValue EndMinute = (INumericValue)((IStructValue)Event).Fields[3];
				IEnumValue Status = (IEnumValue)((IStructValue)Event).Fields[4];
				IEnumValue DayMask = (IEnumValue)((IStructValue)Event).Fields[5];
				// Status 255 or day mask 0 marks a slot as empty, matching the filler that
				// `NewValue` writes into unused slots.
				if (Status.ToNumeric() == 255 || DayMask.ToNumeric() == 0)
				{
					rs = true;
				}
			}
			return rs;
		}

		private bool isValidStatus(int n)
		{
			// Linear search of `ResValue` for the status.
			for(int i=0; i < ResValue.Length; i++)
			{
				if( ResValue[i] == n)
					return true;
			}
			return false;
		}
		#endregion

		#region Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{          
			ComponentGo.Calendars.Resource resource1 = new ComponentGo.Calendars.Resource("Resource");
			ComponentGo.Calendars.Resource resource2 = new ComponentGo.Calendars.Resource("Resource");
			ComponentGo.Calendars.Resource resource3 = new ComponentGo.Calendars.Resource("Resource");
			ComponentGo.Calendars.Resource resource4 = new ComponentGo.Calendars.Resource("Resource");
			ComponentGo.Calendars.Resource resource5 = new ComponentGo.Calendars.Resource("Resource");
            ComponentGo.Calendars.Resource resource6 = new ComponentGo.Calendars.Resource("Resource");
            ComponentGo.Calendars.Resource resource7 = new ComponentGo.Calendars.Resource("Resource");
            ComponentGo.Calendars.Resource resource8 = new ComponentGo.Calendars.Resource("Resource");
                        
            this.ResSched.CellWidth=12;
            this.ResSched.Location = new System.Drawing.Point(0, 0);
            this.ResSched.Name = "ResSched";
            this.ResSched.PrintingMode = ComponentGo.Calendars.PrintingMode.Fit;
            this.ResSched.Resources.AddRange(new ComponentGo.Calendars.Resource[] { resource1, resource2, resource3, resource4, resource5, resource6, resource7, resource8 });
            this.ResSched.ResourceWidth = 100;
			this.ResSched.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.ResSched.RowHeight=20;
			this.ResSched.Size = new System.Drawing.Size(676, 207);
			this.ResSched.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ResSched_KeyDown);
			this.ResSched.AppointmentChanged += new ComponentGo.Calendars.AppointmentEventHandler(this.ResSched_AppointmentChanged);
			Lines = 8;
            this.Name = "OnOffScheduler";
			this.Size = new System.Drawing.Size(804, 210);
			this.SizeChanged += new System.EventHandler(this.uc_SizeChanged);

		}

		#endregion
			
		#region Handler
		protected override void uc_SizeChanged(object sender, System.EventArgs e)
		{
			int WIDTH;
			int HEIGHT;
			double cellwidth;
			int cellwidthInt;
			int rowheight;
			System.Drawing.Size dimension = this.ClientSize;
			WIDTH = dimension.Width;
			HEIGHT= this.ClientSize.Height;

			// The cells share the width left after the resource column and are never narrower than
			// 5 pixels.
			cellwidth = (WIDTH-this.ResSched.ResourceWidth)/TimeCellNumber;
			cellwidthInt = (int)System.Math.Round(cellwidth, 0);
			if(cellwidthInt < 5)
			{
				cellwidthInt = 5;
			}
			// Eight rows share the height minus 50. For example, a client height of 210 gives rows
			// of round(160 / 8) = 20 and an inner scheduler height of 20 × 8 + 50 = 210.
			rowheight = (int)System.Math.Round((HEIGHT-50)/8d, 0);
			
		 
			this.ResSched.CellWidth= cellwidthInt;
			this.ResSched.RowHeight= rowheight;
			
			this.ResSched.Size = new System.Drawing.Size(cellwidthInt*TimeCellNumber + this.ResSched.ResourceWidth,
				rowheight*8+50);
			this.ResSched.Refresh();
			
		}

		private void ResSched_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// The Delete key removes events through `RemoveEvents`.
			if (e.KeyCode == System.Windows.Forms.Keys.Delete)
			{
				this.RemoveEvents();
			}
		}
        
		private void ResSched_AppointmentChanged(object sender, ComponentGo.Calendars.AppointmentEventArgs args)
		{
			SchedEventCollection _tmpEventCol = (SchedEventCollection)this.WeekEvents.Clone();
		}
		#endregion
		
		protected override void InitColors()
		{
			ResColor = new  Color[ResValue.Length];
		
			for ( int i=0; i < ResValue.Length; i++)
			{
				int j = ResValue[i];
				// Status 1 is light blue. Other statuses get an opaque colour built from `i *
				// 255`; for example, index 0 gives black.
				switch(j)
				{
					case 1:
						ResColor[i] = Color.LightBlue;
						break;
					default:
						ResColor[i] = Color.FromArgb(255, Color.FromArgb(i*255));
						break;
				}
			}
		}
        
    }
}
