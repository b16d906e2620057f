using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using ComponentGo.Calendars;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.UI.Schedulers
{
	/// <summary>
	/// Implements IScheduler. DefaultValue must be set before NewValue is read, because every
	/// exported record is created from the field types of DefSchedVal's type, and that field stays
	/// null until DefaultValue is assigned.
	/// </summary>
	public class OccupancyScheduler : System.Windows.Forms.UserControl, IScheduler
	{
			/// <summary>
			/// The members are numbered 0, 1, 3 and 4. The TimeResolution setter handles exactly
			/// these four values and leaves the resolution unchanged for any other value.
			/// </summary>
			private enum MyTimeResolution { One, Half, TenMinutes=3, FiveMinutes };
			/// <summary>
			/// Half matches the starting TimeCellNumber of 48 cells per day.
			/// </summary>
			private MyTimeResolution InternalTimeResolution=MyTimeResolution.Half;
			
		// Day columns of the group grid
			private enum Resources { Mo, Tu, We, Th, Fr, Sa, Su, Ho };
		private string _title;
		private System.Drawing.Size _defSize;
			/// <summary>
			/// Current number of rows. The Lines setter keeps it between 1 and 8 and compares it
			/// with a new value to decide whether the scheduler's resources must be recreated.
			/// </summary>
			private int ResNum=4;
			/// <summary>
			/// ResStatus, ResValue and ResColor are parallel arrays. Position i holds a status's
			/// label, its numeric code and its colour, and the menu item at position i uses the
			/// same index.
			/// </summary>
			protected string[] ResStatus = {"Occupied", "Standby"};
			protected int[] ResValue = {0,3};
			/// <summary>
			/// Holds three default colours. InitColors rebuilds this array so that its length
			/// matches ResValue.
			/// </summary>
			protected Color[] ResColor = {Color.LightBlue, Color.LightCoral, Color.LightSeaGreen};
			/// <summary>
			/// Control height in pixels. The Lines setter sets it to rows*20+47, so 4 rows give
			/// 127. RecalcCellWidth derives the row height from it.
			/// </summary>
			protected int UCHeight=128;
			/// <summary>
			/// Width reserved on the left for groupGrid. It is subtracted from the control width
			/// wherever ResSched is sized.
			/// </summary>
			protected int GridWidth=128;
			/// <summary>
			/// Number of time cells across one day: 24 for hours, 48 for half hours, 144 for ten
			/// minutes and 288 for five minutes. RecalcCellWidth divides the free width by it.
			/// </summary>
			protected int TimeCellNumber=2*24; 
			private bool isHideHoliday;
			/// <summary>
			/// Shows one row per line over a single day, from MinDate to MaxDate, as set in
			/// InitializeComponent.
			/// </summary>
			protected ResourceScheduler ResSched;
			/// <summary>
			/// Cleared and refilled from the appointments after every edit, so it always mirrors
			/// what ResSched shows.
			/// </summary>
			internal SchedEventCollection WeekEvents;
			/// <summary>
			/// The value last assigned through DefaultValue. Its type supplies the field types for
			/// every record that Compile, Complete and NewValue create.
			/// </summary>
			protected IStructValue DefSchedVal =null; 
			/// <summary>
			/// Recorded on mouse down. It places the status context menu and the fine tuning
			/// dialog.
			/// </summary>
			private Point clickPoint;
			
			private ContextMenu EventContextMenu;
			private ContextMenu StatusContextMenu;
		
			/// <summary>
			/// One row per scheduler row. It has columns for the weekdays plus one for holidays,
			/// and its checked cells give each row its day list.
			/// </summary>
			internal GroupGrid groupGrid ;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// OccupancyScheduler_Init leaves ResNum at 4, matching the four designer resources.
		/// Setting Lines to 5 therefore differs from ResNum, so the resources are recreated as five
		/// rows before the cell width is fitted.
		/// </summary>
		public OccupancyScheduler()
		{
				OccupancyScheduler_Init();
				Lines=5;
				RecalcCellWidth();
		}
		/// <summary>
		/// The status arrays are assigned before OccupancyScheduler_Init because ContextMenu_Init,
		/// which runs inside it, builds the menu items from ResStatus. This constructor keeps the
		/// four designer rows.
		/// </summary>
		public OccupancyScheduler(string[] ResourceStatus, int[] ResourceValue)
		{
			//these Values define the status colored in the WO. 
			//Default values for a WO scheduler are: 
			//0-> Normal, 3-> Winter Protection
			ResStatus =ResourceStatus;
			ResValue=ResourceValue;
			ResColor=new Color[3]{Color.LightBlue, Color.LightCoral, Color.LightSeaGreen};
			OccupancyScheduler_Init();
		}
		/// <summary>
		/// InitializeComponent must run first, because it creates groupGrid, ResSched and both
		/// context menus, which the rest of this method uses.
		/// </summary>
		private void OccupancyScheduler_Init()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			DateTime myDate;
			string[] DayTimeLabels=new String[8];
			// Builds the labels from seven consecutive days that start on a fixed Monday, so label
			// i lines up with Resources member i (Mo to Su). Each label is the first letter of the
			// current culture's day name in upper case; in an English culture, Monday gives "M".
			for(int i=0;i<7;i++)
			{
				myDate=new DateTime(2005,6,6+i);
				DayTimeLabels[i]=myDate.ToString("dddd").Substring(0,1).ToUpper();	
			}
			// Index 7 is the holiday column, which the loop above does not fill.
			DayTimeLabels[(int)Resources.Ho]= "H";	
			groupGrid.DayLabels=DayTimeLabels;
			
			WeekEvents=new SchedEventCollection(new TimeSpan(0,0,0,0));	
			
			//this code ensures that the resources are not forced to be rendered as empty
			foreach(Resource res in ResSched.Resources)
			{
				res.ForceEmpty=false;
			}
			
			ContextMenu_Init();
			// Brings ResNum back in line with the four resources created by the designer, so the
			// Lines setter compares against the real count.
			ResNum=4; //default number of rows
			UCHeight=128;
			GridWidth=128;
		}
		/// <summary>
		/// Builds two submenus with one item per status from ResStatus. Each item's Index equals
		/// its position i, and the click handlers use that index to read ResValue and ResColor.
		/// Both menus are cleared first, so this method can run again when StatusLabel, StatusValue
		/// or StatusColor change without duplicating items.
		/// </summary>
		protected void ContextMenu_Init()
		{
			EventContextMenu.MenuItems.Clear();
			StatusContextMenu.MenuItems.Clear();
			MenuItem [] MenuItems=new MenuItem[ResStatus.Length];
			MenuItem [] ListenMenuItems=new MenuItem[ResStatus.Length];
			
			for(int i=0;i<ResStatus.Length;i++)
			{
				MenuItems[i]=new MenuItem(ResStatus[i]);
				ListenMenuItems[i]=new MenuItem(ResStatus[i]);
				MenuItems[i].Click +=new System.EventHandler(MenuItemStatus_Select);
				ListenMenuItems[i].Click +=new System.EventHandler(MenuStatus_Select);
			}
			
			// The "Status" entry must stay at position 0, because resourceScheduler_Default and
			// ResSched_MouseUp count its children through MenuItems[0].
			StatusContextMenu.MenuItems.Add("Status", ListenMenuItems);
			// "Change Status" is offered only when there are two or more statuses.
			if(MenuItems.Length>1)EventContextMenu.MenuItems.Add("Change Status", MenuItems);
			EventContextMenu.MenuItems.Add("Remove Event", new System.EventHandler(MenuItemRemove_Select));
			EventContextMenu.MenuItems.Add("Fine Tuning", new System.EventHandler(MenuItemFineTuning_Select));	
		}
		/// 
		/// Clean up any resources being used.
		/// 
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		
		private ResourceScheduler Current
		{
			get{return ResSched;}
		}
		private GroupGrid CurrentGroupGrid
		{
			get{return groupGrid;}
		}
		private SchedEventCollection CurrentEventCollection
		{
			get{return WeekEvents;}
		}
		/// <summary>
		/// Each case sets the number of cells per day, sets the matching library resolution, refits
		/// the cell width and then resizes ResSched. For example, TenMinutes gives 24*6 = 144
		/// cells.
		/// </summary>
		private MyTimeResolution TimeResolution
		{
			get{return InternalTimeResolution;}
			set
			{
				switch (value)
				{
					case MyTimeResolution.One:
						TimeCellNumber=24;
						InternalTimeResolution=value;
						Current.HoursResolution=HoursResolutions.OneHour;
						RecalcCellWidth();
						// The assigned value is ignored. The Size setter of this class only fits
						// ResSched to the control width less GridWidth and the control height less
						// 3.
						Size=base.Size;
						break;
						
					case MyTimeResolution.Half:
						TimeCellNumber=48;
						InternalTimeResolution=value;
						Current.HoursResolution=HoursResolutions.HalfHour;
						RecalcCellWidth();
						Size=base.Size;
						break;
						
					case MyTimeResolution.TenMinutes:
						TimeCellNumber=24*6;
						InternalTimeResolution=value;
						Current.HoursResolution=HoursResolutions.TenMinutes;
						RecalcCellWidth();
						Size=base.Size;
						break;
					case MyTimeResolution.FiveMinutes:
						TimeCellNumber=24*12;
						InternalTimeResolution=value;
						Current.HoursResolution=HoursResolutions.FiveMinutes;
						RecalcCellWidth();
						Size=base.Size;
						break;
					default:
						value=InternalTimeResolution;
						break;
				}
			}
		}
		/// <summary>
		/// True hides the holiday column by shrinking the grid to 7 columns; false shows 8. The
		/// current row count comes from Lines.
		/// </summary>
		public virtual bool HideHoliday
		{
			get
			{
				return isHideHoliday;
			}
			set
			{
				isHideHoliday=value;
				if(isHideHoliday==true)
				{
					groupGrid.GridSize=new Size(7,Lines);
				}
				else
				{
					groupGrid.GridSize=new Size(8,Lines);
				}
			}
		}
		/// <summary>
		/// Clamps the row count to 1..8, so 10 becomes 8 and UCHeight becomes 8*20+47 = 207. The
		/// grid is resized, and the scheduler's resources are rebuilt only when the count changes.
		/// </summary>
		public virtual int Lines
		{
			get{return ResNum;}	
			set
			{

				if(value<1)value=1;
				if(value>8) value=8;
				UCHeight=value*20+47;
				
				if(isHideHoliday==true)
				{
					groupGrid.GridSize=new Size(7,value);
				}
				else
				{
					groupGrid.GridSize=new Size(8,value);
				}

				// if the value of the new lines are different, recreate the resources
				if(value!=ResNum)
				{
					// Each new row is a resource named "Resource". Rows are matched by index
					// everywhere else, so the names play no part in that matching.
					ResSched.Resources.Clear();
					for(int i=0;i<value;i++)ResSched.Resources.Add(new Resource("Resource"));
				}
				// this.Size resolves to the Size property of this class, so this call fits
				// ResSched to the control's current size. The width and height built here are not
				// applied to the control itself.
				this.Size= new System.Drawing.Size(base.Size.Width,UCHeight);
				// ResNum is updated last, so the comparison above sees the old count.
				ResNum=value;
			}
		}

		/// <summary>
		/// Hides the base Size. The setter ignores the given value and sizes ResSched the same way
		/// uc_SizeChanged does; the getter returns the control's own size.
		/// </summary>
		public System.Drawing.Size Size
		{
			set{Current.Size=new Size(this.Width-GridWidth,this.Height-3);}
			get{return base.Size;}
		}
		public string Title{get{return _title;}}
		public System.Drawing.Size DefaultContainerSize{get{return _defSize;}}
		public string[] DayLabels
		{
			set
			{
				groupGrid.DayLabels=value;
			}
		}
		/// <summary>
		/// Any assigned array is ignored.
		/// </summary>
		public virtual string[] DayNames
		{
			set
			{
				// none day names for this type of scheduler
			}
		}
		public string[] StatusLabel
		{
			get{return ResStatus;}
			// A new label list rebuilds both menus. It must keep the same length as StatusValue
			// and StatusColor, because lookups share one index across all three arrays.
			set{ResStatus=value; ContextMenu_Init();}
		}
		public int[] StatusValue
		{
			get{return ResValue;}
			// Colours are rebuilt before the menus, so every status has a colour at its index.
			set{ResValue=value;InitColors();ContextMenu_Init();}
		}
		/// <summary>
		/// Gives codes 0, 3 and 2 fixed colours. Any other code gets a colour from its position:
		/// i=1 yields ARGB 255, which becomes opaque blue (0,0,255), and i=2 yields 510, which
		/// becomes green 1 and blue 254.
		/// </summary>
		protected virtual void InitColors()
		{
			ResColor=new Color[ResValue.Length];
			for(int i=0;i<ResValue.Length;i++)
			{
				switch ((int)ResValue[i])
				{
					//0 default=LightBlue
					case 0:
						ResColor[i]=Color.LightBlue ;
						break;
						
					//3 Freeze protection=LightCoral
					case 3:
						ResColor[i]=Color.LightCoral;
						break;

					//2 Survival=Goldenrod
					case 2:
						ResColor[i]=Color.Goldenrod;
						break;
						
					default: // do something to get not conflicting colors
						// Color.FromArgb(i*255) produces a colour with alpha 0. The outer call
						// forces alpha to 255, so every generated colour is opaque.
						ResColor[i]=Color.FromArgb(255, Color.FromArgb(i*255));
						break;
				}
			}
		}

		public Color[] StatusColor
		{
			get{return ResColor;}
			set{ResColor=value;ContextMenu_Init();}
		}
		/// <summary>
		/// Runs in this order: first, fill in undefined grid days; second, rebuild WeekEvents from
		/// the appointments; third, add closing events for rows without checked days; fourth,
		/// export. It throws SchedulerException when any group needs more than five records and
		/// shows a warning box when the inconsistency text is not empty.
		/// </summary>
		public virtual IValue NewValue
		{
			get
			{
				groupGrid.ManageTheUndefinedDays(WeekEvents.IsDayEndingAtMidnigth(groupGrid.LastDefinedDay()));
				//transform the SchedEventCollection of the events into an arraylist
				Rebuild_SchedEventCollection();

				//if on a row exists an event but not a checkbox, perfom an autocompletion. -> add an event at the ending of the row
				//to avoid Day Overlap
				
				WOCompiler.AddEventsForVoidGroups(this,WeekEvents);
				
				//define the new IValue of the SchedulerValues
				System.Collections.ArrayList WeekGroupElem=new ArrayList();

				System.Collections.ArrayList LoadedGroups=new ArrayList();
				IValue[][] TempSchedElem=null;
				IValue[][] newSchedElem=null;
				
				// With no events, Compile() produces 25 placeholder records. These are copied into
				// a new array sized to DefSchedVal's field count, starting at slot 0.
				if(WeekEvents.Count==0)
				{
					//default value
					TempSchedElem=Compile();
					newSchedElem=_loadSchedulerEvents(newSchedElem,TempSchedElem,0);
				}
				else
				{
					ExportInfo ei=_calculateExportInfo(WeekEvents);
					string errMsg=ei.GetErrMsg();
					if(errMsg!="")
					{
						errMsg="The number of events exceeds the limits:\n"+errMsg;
						throw new SchedulerException(errMsg);
					}
		
					string wMsg=ei.GetInconsistencyMsg(this.groupGrid);
					if(wMsg!="")
					{
						wMsg="Warning:\n"+wMsg;
						MessageBox.Show(wMsg,"Warning",MessageBoxButtons.OK,MessageBoxIcon.Warning);
					}
					newSchedElem=_loadSchedulerEvents(ei);
				}
				// Groups with fewer than five records leave empty slots. Complete fills those
				// slots with placeholders whose group number is the slot index divided by five, so
				// slot 12 belongs to group 2.
				Complete(newSchedElem);
				IValue newVal;
				// The record array is wrapped with DefSchedVal's type, and that type then creates
				// the returned value.
				object newValue=new CSchedulerValues(DefSchedVal.Type, newSchedElem);
				newVal = DefSchedVal.Type.CreateValue((object)newValue);
				return newVal;
			}
		}
		public virtual IValue DefaultValue
		{
			get
			{
				return DefSchedVal;
			}
			set
			{
				int PreviousStatus=255 ;
				if(WOCompiler.checkType(value.Type))
				{
					int currentGroupId=-1;
					SchedEventCollection eventCollection=new SchedEventCollection();
					SchedEventCollection auxEventCollection=new SchedEventCollection();
					ArrayList LoadedGroupID=new ArrayList();
					ArrayList OrderedValueGroup=new ArrayList();
					DefSchedVal=(IStructValue)value;
					if(DefSchedVal!=null)
					{
						// For this type ID the holiday column is hidden.
						if(DefSchedVal.Type.ID=="SNVT_40051") this.HideHoliday=true;

						WeekEvents.Clear();
						Current.Appointments.Clear();

						do
						{
							// Reset before each scan, so the do loop ends when no record has an
							// unseen group.
							currentGroupId=-1;
					
							//retrieve the eventGroup to inflate
							foreach(IValue Ev in DefSchedVal.Fields)
							{
								IStructValue SingleEvent=(IStructValue)Ev;
								// Field 0 holds the group number. It is stored here plus one, so
								// groups are numbered from 1.
								INumericValue GroupID=(INumericValue)SingleEvent.Fields[0];
								if(!LoadedGroupID.Contains((int)GroupID.ToNumeric()+1))
								{
									currentGroupId=(int)GroupID.ToNumeric()+1;
									LoadedGroupID.Add(currentGroupId);
									break;
								}/*end if !LoadedGroupID.Contains*/
								else
								{
									currentGroupId=-1;
								}/*end if*/
							}/*end foreach*/
					
							if(currentGroupId!=-1)
							{
								OrderedValueGroup.Clear();
								foreach(IValue Ev in DefSchedVal.Fields)
								{
									IStructValue SingleEvent=(IStructValue)Ev;
									INumericValue GroupID=(INumericValue)SingleEvent.Fields[0];
									if(currentGroupId==(int)GroupID.ToNumeric()+1) 
									{
										//discard the not available Values
										if(IsEventNull(SingleEvent))break;
                                        
										INumericValue DayTimeHour=(INumericValue)SingleEvent.Fields[1];
										INumericValue DayTimeMinutes=(INumericValue)SingleEvent.Fields[2];
										IEnumValue SchedValue=(IEnumValue)SingleEvent.Fields[3];

										IEnumValue DayMask=(IEnumValue)SingleEvent.Fields[4];
										int [] EventRecord=new int[5]{(int)DayTimeHour.ToNumeric(),
																(int)DayTimeMinutes.ToNumeric(),
																SchedValue.ToNumeric(),
																DayMask.ToNumeric(),
																((int)DayTimeHour.ToNumeric()*60)
																+((int)DayTimeMinutes.ToNumeric())};
                                        
										//load the events ordered by time in a temporary arrayList
										bool inserted=false;
										// Insertion sort on minutes since midnight. A record is
										// inserted only before a strictly later one, so records
										// with equal times keep their read order.
										for(int i=0;i<OrderedValueGroup.Count;i++)
										{
											if(EventRecord[4]<((int[])OrderedValueGroup[i])[4])
											{
												OrderedValueGroup.Insert(i,EventRecord);
												inserted=true;
												break;
											}
										}
										if(!inserted) OrderedValueGroup.Add(EventRecord);
									}
								}/*end foreach*/
								SchedEventCollection tmpCol=DeCompile(OrderedValueGroup,currentGroupId,ref PreviousStatus);
								foreach(SchedEvent ev in tmpCol)
								{
									if(((ev.Value!=(int)OccupancyValues.Unoccupied 
										&& ev.Value!=(int)OccupancyValues.Invalid) ||
										(ev.Value==(int)OccupancyValues.Unoccupied
										&& ev.dateEnd.Second==(int)1)) && ev.IdArray.Count>0) 
									{
										auxEventCollection.Add(ev);
									}
								}
							}/*end if != -1*/
						
					
						}while(!(currentGroupId==-1));/*end loading eventGroup*/
				
					}/*end if!=null*/
					// Passes false for the week view, so each group is drawn on the next row in
					// order, and its days are checked on that row.
					Gen_AppCollfromEventColl(auxEventCollection,Current,groupGrid,false);
					// Sets the selection start to 0:00 and then to 1:00 on the scheduler's first
					// day. EnsureSelectionVisible then scrolls to that selection.
					Current.SelectedDateBegin=new DateTime(2000,1,1,0,0,0);
					Current.SelectedDateBegin=new DateTime(2000,1,1,1,0,0);
					Current.EnsureSelectionVisible();
				}
				else
					throw new InvalidCastException("Valid types for Week Occupancy Scheduler are 40050 and 40051");
			}
		}
		
		#region Component Designer generated code
		/// 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// 
		private void InitializeComponent()
		{
			ComponentGo.Calendars.Resource Res1=new Resource("Res1");	
			ComponentGo.Calendars.Resource Res2=new Resource("Res2");	
			ComponentGo.Calendars.Resource Res3=new Resource("Res3");
			ComponentGo.Calendars.Resource Res4=new Resource("Res4");
			this.groupGrid = new GroupGrid();
			this.ResSched = new ComponentGo.Calendars.ResourceScheduler();
			this.EventContextMenu = new System.Windows.Forms.ContextMenu();
			this.StatusContextMenu = new System.Windows.Forms.ContextMenu();
			this.SuspendLayout();
			// 
			// groupGrid
			// 
			this.groupGrid.DayLabels = new string[] {
														"S",
														"M",
														"T",
														"W",
														"T",
														"F",
														"S",
														"H"};
			this.groupGrid.GridSize = new System.Drawing.Size(8, 4);
			this.groupGrid.Location = new System.Drawing.Point(0, 24);
			this.groupGrid.Name = "groupGrid";
			this.groupGrid.Size = new System.Drawing.Size(128, 104);
			this.groupGrid.TabIndex = 1;
			this.groupGrid.OnGroupGrid_Changed += new GroupGrid.GroupGrid_ChangedHandler(this.OnGroupGrid_Change);
			// 
			// ResSched
			// 
			ResSched.AccessibleRole=System.Windows.Forms.AccessibleRole.Grip;
			ResSched.AllowOverlap = false;
			ResSched.AmPmMode = ComponentGo.Calendars.AmPmMode.None;
			this.ResSched.CellWidth = 11;
			this.ResSched.DateFont = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.ResSched.DateLabelFormat = " ";
			this.ResSched.EnableEditInPlace = false;
			this.ResSched.FirstDateTime = new System.DateTime(2000, 1, 1, 0, 0, 0, 0);
			this.ResSched.FreeHourColor = System.Drawing.Color.Khaki;
			this.ResSched.FreeDay = ComponentGo.Calendars.FreeDays.Red;
			this.ResSched.Location = new System.Drawing.Point(128, 0);
			this.ResSched.MaxDate = new System.DateTime(2000, 1, 2, 0, 0, 0, 0);
			this.ResSched.MinDate = new System.DateTime(2000, 1, 1, 0, 0, 0, 0);
			this.ResSched.Name = "ResSched";
			Res1.BackColor = System.Drawing.Color.Transparent;
			this.ResSched.Resources.AddRange(new ComponentGo.Calendars.Resource[] {
																					  Res1
																					  ,Res2
																					  ,Res3
																					  ,Res4
																				  });
			this.ResSched.ResourceWidth = 0;
			this.ResSched.ScrollBars = System.Windows.Forms.ScrollBars.None;
			this.ResSched.Size = new System.Drawing.Size(528, 125);
			this.ResSched.TabIndex = 0;
			this.ResSched.TodayMarkerVisible = false;
			
			this.ResSched.WorkHourBegin = System.TimeSpan.Parse("00:00:00");
			this.ResSched.WorkHourEnd = System.TimeSpan.Parse("12:00:00");
			this.ResSched.MouseDown +=new MouseEventHandler(this.ResSched_MouseDown);
			this.ResSched.MouseUp +=new MouseEventHandler(this.ResSched_MouseUp);
			this.ResSched.Default += new System.EventHandler(this.resourceScheduler_Default);
			this.ResSched.AppointmentChanged += new ComponentGo.Calendars.AppointmentEventHandler(this.resourceScheduler_AppointmentChanged);
			this.ResSched.KeyDown+=new KeyEventHandler(this.ResSched_KeyDown);
			// 
			// OccupancyScheduler
			// 			
			this.Controls.Add(this.ResSched);
			this.Controls.Add(this.groupGrid);
			this.Name = "OccupancyScheduler";
			this.Size = new System.Drawing.Size(656, 125);
			this.SizeChanged+=new EventHandler(this.uc_SizeChanged);
			this.ResumeLayout(false);
		}
		#endregion
		#region PIUTTOSTO CHE PRIVATO INTERNAL
		internal void setTitle(string s)
		{
			_title=s;
		}
		internal void setSize(System.Drawing.Size s)
		{
			_defSize=s;
		}
		/// <summary>
		/// Builds a throwaway collection holding every current appointment plus the candidate,
		/// sorted and packed. _exceedLimits can then check the result before anything is added.
		/// Each event's day list comes from its row's checked cells, and its group is the row index
		/// plus 1.
		/// </summary>
		protected internal virtual SchedEventCollection _simulateAddEvent(ExtendedAppointment ap)
		{
			SchedEvent myEvent;
			SchedEventCollection SimColl=new SchedEventCollection(new TimeSpan(0,0,0,0));
			foreach(ExtendedAppointment thisAppointment in Current.Appointments)
			{
				myEvent=new SchedEvent(thisAppointment.DateBegin, thisAppointment.DateEnd, thisAppointment.Status, CurrentGroupGrid.IndexOfCheckedOnRow(thisAppointment.ResourceIndex),thisAppointment.ResourceIndex+1);
				SimColl.Add(myEvent);
			}
			//Aggiunta Evento
			myEvent=new SchedEvent(ap.DateBegin, ap.DateEnd, ap.Status, CurrentGroupGrid.IndexOfCheckedOnRow(ap.ResourceIndex),ap.ResourceIndex+1);
			SimColl.Add(myEvent);
			SimColl.SortList();
			SimColl.Pack();
			return SimColl;
		}
		/// <summary>
		/// The index selects the status from the parallel arrays. The first selected appointment,
		/// if any, is opened for fine tuning instead. A new appointment is created only when
		/// nothing is selected, the row has checked days and the selection spans time.
		/// </summary>
		protected void AddEvent(int index)
		{
			Appointment tempApp=Current.Appointments.FirstSelected;
			_fineTuning(tempApp);
			//next if	 is necessary for skipping the double event added
			//when the default event and the addevent are called. 
			//the right event is addressed, and the Selected flag is down for the first event.
			if(tempApp==null && CurrentGroupGrid.CountofCheckedOnRow(Current.SelectedResource)!=0)
			{
				if(Current.SelectedDateBegin<Current.SelectedDateEnd)
				{
					// Created with status 0. The chosen status code is set a few lines below.
					tempApp=new ExtendedAppointment(Current.SelectedDateBegin, Current.SelectedDateEnd, 0, Current.SelectedDateBegin);
					tempApp.ResourceIndex=Current.SelectedResource;
					tempApp.BusyColor=Color.Navy;
					tempApp.BackColor=ResColor[index];
					tempApp.Text=ResStatus[index];
					((ExtendedAppointment)tempApp).Status=ResValue[index];
					SchedEventCollection tempColl=_simulateAddEvent((ExtendedAppointment)tempApp);
					// A non-empty message rejects the candidate. The appointment is then never
					// added, and WeekEvents is left unchanged.
					string errMsg= _exceedLimits((ExtendedAppointment)tempApp,tempColl);
					if(errMsg=="")
					{
						Current.Appointments.Add(tempApp);
						tempApp.EnsureVisible();
						Rebuild_SchedEventCollection();
					}
					else
					{
						MessageBox.Show("The number of events exceeds the limits.\n"+errMsg,"Error",MessageBoxButtons.OK,MessageBoxIcon.Error);
					}
				}
			}
		}
		//This function parses the ScheduleEvents stored in the Scheduler and it writes them in a SchedEventCollection that is flagged to be reordered and packed.
		protected internal virtual void Gen_EventCollfromAppColl(ResourceScheduler ResSched, SchedEventCollection EveColl)
		{
			SchedEvent myEvent;
			foreach(ExtendedAppointment thisAppointment in ResSched.Appointments)
			{
				if(CurrentGroupGrid.CountofCheckedOnRow(thisAppointment.ResourceIndex)>0)
				{
					myEvent=new SchedEvent(thisAppointment.DateBegin, thisAppointment.DateEnd, thisAppointment.Status, CurrentGroupGrid.IndexOfCheckedOnRow(thisAppointment.ResourceIndex), thisAppointment.ResourceIndex+1);
					EveColl.Add(myEvent);
				}
			}
			EveColl.SortList();
			if(EveColl.Pack())RedrawAppointments(WeekEvents,ResSched,groupGrid);
		}
		//This function parses the ScheduleEvents stored in the Scheduler and it writes them in a SchedEventCollection that is flagged to be reordered and packed.
		//It's used during the First time initialization, based on the idArray of the appointment that represent the element of the groupgrid
		internal virtual void Gen_AppCollfromEventColl(SchedEventCollection EveColl, ResourceScheduler ResSched, GroupGrid GGrid, bool IsWeekView)
		{
			int i=0;
			int j=0;
			ArrayList[] events=GroupSchedEvent(EveColl);
			GGrid.Clear();
			if(IsWeekView)GGrid.CheckDiag();
			// Stops at the first empty bucket, because GroupSchedEvent fills buckets in order.
			for(i=0;i<8 && events[i]!=null;j++,i++)
			{
				foreach(SchedEvent ev in events[i])
				{
					ExtendedAppointment app=new ExtendedAppointment(ev.dateBegin,ev.dateEnd,ev.Value,ResSched.MinDate);
					if(IsWeekView){app.ResourceIndex=(int)ev.IdArray[0];}
					else {app.ResourceIndex=j;}
					app.BusyColor=Color.Navy;
					int count=0;
					app.Status=ev.Value;
					// Linear search. count ends at the index of the first matching code, or at
					// ResValue.Length when no code matches.
					foreach(int status in ResValue)
					{
						if(ResValue[count]==ev.Value)break;
						count++;
					}
					if(count<ResStatus.Length)
					{
						app.BackColor=ResColor[count];
						app.Text=ResStatus[count];
						ResSched.Appointments.Add((Appointment)app);
						app.EnsureVisible();
						GGrid.SetCheckedOnRow(i,ev.IdArray);
					}
					else if (ev.Value==(int)OccupancyValues.Unoccupied && ev.dateEnd.Second==1) //ev.dateEnd.Second corrsponds to the kind of inter-boundary event we are facing
					{
						GGrid.SetCheckedOnRow(i,ev.IdArray);
					}
				}
			}

		}
		/// <summary>
		/// Rebuilds every appointment. Each event goes to row Group-1, the row it was read from
		/// when it was built.
		/// </summary>
		internal virtual void RedrawAppointments(SchedEventCollection EveColl,ResourceScheduler ResSched, GroupGrid GGrid)
		{
			ResSched.Appointments.Clear();
			int i=0;
			int j=0;
			ArrayList[] events=GroupSchedEvent(EveColl);
			for(i=0;i<8 && events[i]!=null;j++,i++)
			{
				foreach(SchedEvent ev in events[i])
				{
					ExtendedAppointment app=new ExtendedAppointment(ev.dateBegin,ev.dateEnd,ev.Value,ResSched.MinDate);
					app.ResourceIndex=ev.Group-1;
					app.BusyColor=Color.Navy;
					int count=0;
					app.Status=ev.Value;
					foreach(int status in ResValue)
					{
						if(ResValue[count]==ev.Value)break;
						count++;
					}
					
						app.BackColor=ResColor[count];
						app.Text=ResStatus[count];
						ResSched.Appointments.Add((Appointment)app);
						app.EnsureVisible();
				}
			}
		}
		/// <summary>
		/// Places each event in the first bucket whose events share its day list, or opens the
		/// first empty bucket, keeping each bucket sorted by start time. An event whose day list
		/// would need a ninth bucket is placed in no bucket.
		/// </summary>
		public System.Collections.ArrayList[] GroupSchedEvent(SchedEventCollection EveColl)
		{
			System.Collections.ArrayList[] result=new System.Collections.ArrayList[8];
			int index=0;
			int j=0;
			bool found=false;
			foreach(SchedEvent ev in EveColl)
			{
				index=0;
				found=false;
				do
				{
					if(result[index]==null)
					{
						result[index]=new System.Collections.ArrayList();
						result[index].Add(ev);
						found=true;
					}
					else
					{
						if(ev.hasSameIdArray((SchedEvent)result[index][0]))
						{
							int count=result[index].Count;
							// Inserts before the first event that starts strictly later. Events
							// with equal starts therefore go after the existing ones.
							for(j=0;j<count && !found;j++)
							{
								if(((SchedEvent)result[index][j]).dateBegin>ev.dateBegin)
								{
									result[index].Insert(j,ev);
									found=true;
								}
							}
							if(!found)
							{
								result[index].Add(ev);
								found=true;
							}
						}
					}
					index++;
				}
				while(index<8 && !found);
					
			}
			
			return result;
		}
		#endregion
		
		#region Events handling methods
		/// <summary>
		/// Rows with no checked day are forced empty, so their appointments are hidden.
		/// WarnResError then marks the rows whose appointments are now hidden.
		/// </summary>
		private void OnGroupGrid_Change(object sender)
		{
			//ensure that if a resources has no checkbox flagged, it will not shown any event
			foreach(Resource res in Current.Resources)
			{
				if(CurrentGroupGrid.CountofCheckedOnRow(Current.Resources.IndexOf(res))==0)
				{
					res.ForceEmpty=true;
				}
				else
				{
					res.ForceEmpty=false;
				}
			}
			WarnResError();
		}
		/// <summary>
		/// With nothing selected and several statuses, the status menu opens at the click if the
		/// row has checked days; otherwise the user is warned. With a single status, the event is
		/// added with status index 0. With a selected appointment, AddEvent opens fine tuning for
		/// it.
		/// </summary>
		protected void resourceScheduler_Default(object sender, System.EventArgs e)
		{
			Appointment Current=this.Current.Appointments.FirstSelected;
			if(Current==null)
			{
				//if there is a days to be checked, and there are more than one status, show the menu
				if(StatusContextMenu.MenuItems[0].MenuItems.Count>1)
				{
					if(CurrentGroupGrid.CountofCheckedOnRow(this.Current.SelectedResource)!=0)StatusContextMenu.Show(this, clickPoint);
					else MessageBox.Show(this,"Select the days first.","Schedulers",MessageBoxButtons.OK,MessageBoxIcon.Warning);
				}
				else
				{
					//this is used for ClimateCtrl 
					AddEvent(0);
				}
			}
			else
			{
				//next call is used for Occupancy Scheduling
				AddEvent(0);
			}
		}
		/// <summary>
		/// Rounds both ends to the time resolution. An end at 23:59, or at 0:00 after the begin,
		/// becomes 23:59:59 on the begin's day. Compile later writes that second 59 as hour 24,
		/// minute 0.
		/// </summary>
		private void resourceScheduler_AppointmentChanged(object sender, ComponentGo.Calendars.AppointmentEventArgs args)
		{
			//while dragging an edge, correct the minutes with the resolution
			DateTime RoundedDateEnd=WOCompiler.RoundTime(args.Appointment.DateEnd);
			DateTime RoundedDateBegin=WOCompiler.RoundTime(args.Appointment.DateBegin);
			args.Appointment.DateEnd=RoundedDateEnd;
			args.Appointment.DateBegin=RoundedDateBegin;
			if(RoundedDateEnd.Hour==23 && RoundedDateEnd.Minute==59 || 
				( RoundedDateEnd.Hour==0 &&  RoundedDateEnd.Minute==0 && RoundedDateEnd>RoundedDateBegin))
				args.Appointment.DateEnd=new DateTime(RoundedDateEnd.Year, RoundedDateEnd.Month, RoundedDateBegin.Day, 23, 59, (int)(59));
			Rebuild_SchedEventCollection();
			WarnResError();
		}
		/// <summary>
		/// A right click on an appointment selects it and shows the event menu at the mouse point.
		/// A right click on empty space shows the status menu at clickPoint, which already carries
		/// the grid offset.
		/// </summary>
		private void ResSched_MouseUp(object sender, MouseEventArgs e)
		{
			Point ScreenPt=new Point(e.X,e.Y);
			Appointment tmpApp=Current.HitAppointmentTest(ScreenPt);
			if(e.Button==MouseButtons.Right)
			{
				if(tmpApp != null)
				{
					tmpApp.Selected=true;
					EventContextMenu.Show(this,ScreenPt);
				}
				else
				{
					//if a context menu exists and we are not hitting an event, show the context menu if not empty
					if(StatusContextMenu.MenuItems[0].MenuItems.Count>0)
					{
						if(CurrentGroupGrid.CountofCheckedOnRow(Current.SelectedResource)!=0)StatusContextMenu.Show(this, clickPoint);
						else MessageBox.Show(this,"Select the days first.","Schedulers",MessageBoxButtons.OK,MessageBoxIcon.Warning);
					}
				}
			}
		}
		private void MenuItemRemove_Select(object sender, System.EventArgs e)
		{
			this.RemoveEvents();
		}
		/// <summary>
		/// The Selected array is taken before anything is removed. The loop body assigns Ap and the
		/// increment removes it, so every selected appointment is removed once before WeekEvents is
		/// rebuilt.
		/// </summary>
		protected void RemoveEvents()
		{
			Appointment Ap;
			Appointment[] Events=Current.Appointments.Selected;
			for(int i=0;i<Events.Length;
				Current.Appointments.Remove(Ap),i++)
				Ap=(Appointment)Events[i];
			Rebuild_SchedEventCollection();
		}
		private void MenuItemStatus_Select(object sender, System.EventArgs e)
		{
			ExtendedAppointment tempApp;
			Appointment[] Events=Current.Appointments.Selected;
			for(int i=0;i<Events.Length;
				i++)
			{
				tempApp=(ExtendedAppointment)Events[i];
				// The sender's Index is its position in the "Change Status" submenu.
				// ContextMenu_Init built that submenu in status order, so the same index selects
				// the code, the colour and the label.
				tempApp.Status=ResValue[((MenuItem)sender).Index];
				tempApp.BackColor=ResColor[((MenuItem)sender).Index];
				tempApp.Text=((MenuItem)sender).Text;
			}
			Rebuild_SchedEventCollection();
		}
		private void MenuItemFineTuning_Select(object sender, System.EventArgs e)
		{
			Appointment tempApp=this.Current.Appointments.FirstSelected;
			_fineTuning(tempApp);
		}
		private void MenuStatus_Select(object sender, System.EventArgs e)
		{
			AddEvent(((MenuItem)sender).Index);
		}
		/// <summary>
		/// Fits ResSched to the control width less GridWidth and the height less 3, then refits the
		/// cell width and row height to the new size.
		/// </summary>
		protected virtual void uc_SizeChanged(object sender, System.EventArgs e)
		{
			int innerWidth=this.Width-GridWidth;
			int innerHeight=this.Height-3;
			Current.Size=new Size(innerWidth, innerHeight);
			RecalcCellWidth();
		}
		/// <summary>
		/// Mouse coordinates are relative to ResSched, while ContextMenu.Show(this, ...) takes
		/// coordinates relative to this control. Outside OnOffScheduler, the point is therefore
		/// shifted right by the grid width.
		/// </summary>
		private void ResSched_MouseDown(object sender, MouseEventArgs e)
		{
			if(this is OnOffScheduler)clickPoint=new Point(e.X,e.Y);
			else clickPoint=new Point(e.X + groupGrid.Size.Width,e.Y);
		}
		/// <summary>
		/// Runs after every appointment change, so WeekEvents, the limit checks and the export see
		/// the current appointments.
		/// </summary>
		private void Rebuild_SchedEventCollection()
		{
			WeekEvents.Clear();
			Gen_EventCollfromAppColl(Current,WeekEvents);
		}
		private void ShowErrorOnRes(int idx, bool isError)
		{
			if(isError)Current.Resources[idx].BackColor=Color.Red;
			else Current.Resources[idx].BackColor=Color.Transparent;
		}
		/// <summary>
		/// Colours a row red when it has appointments but no checked day, and clears the colour
		/// otherwise.
		/// </summary>
		private void WarnResError()
		{
			for(int i=0;i<Current.Resources.Count;i++)
			{
				if(CountEventOnRes(i)>0 && CurrentGroupGrid.CountofCheckedOnRow(i)==0)ShowErrorOnRes(i,true);
				else ShowErrorOnRes(i,false);
			}
		}
		private int CountEventOnRes(int idx)
		{
			int result=0;
			foreach(ExtendedAppointment ap in Current.Appointments)
			{
				if(ap.ResourceIndex==idx)result++;
			}
			return result;
		}
		#endregion
		#region Compile functions
		/// <summary>
		/// Turns the time-sorted events of one group into records. The first start gives a record.
		/// A gap gives an Unoccupied record at the previous end. A change of status, or a gap
		/// before the same status, gives a record at the new begin. For example, 8:00–12:00 and
		/// 13:00–17:00 with the same status give 8:00, 12:00 Unoccupied, 13:00, 17:00 Unoccupied
		/// and one Invalid pad.
		/// </summary>
		private IValue[][] Compile(System.Collections.ArrayList CurrGroupElem, int GroupIndex)
		{
			/*
			return		|Group	|Hours	|Mins	|Value	|DayMask|
			CurrFields	|0		|1		|2		|3		|4		|
			
			*/
			IValue[][] result=new IValue[25][];
			int j=0;
			int k=0;
			for(; k<CurrGroupElem.Count; k++)
			{
				//First time use
				if(k==0)
				{
					//record the first element
					int hour=((SchedEvent)CurrGroupElem[k]).dateBegin.Hour;
					int min=((SchedEvent)CurrGroupElem[k]).dateBegin.Minute;
					result[j] = new IValue[5];
					result[j][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[0].CreateValue((object)GroupIndex);
					result[j][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[1].CreateValue((object)hour);
					result[j][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[2].CreateValue((object)min);
					result[j][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[3].CreateValue((object)((SchedEvent)CurrGroupElem[k]).Value);
					result[j][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[4].CreateValue((object)WOCompiler.CalcDayMask(((SchedEvent)CurrGroupElem[k]).IdArray));
					j++;
				}
				else
				{
						//always the same value until the next event
						if(	((SchedEvent)CurrGroupElem[k]).dateBegin.Hour!=((SchedEvent)CurrGroupElem[k-1]).dateEnd.Hour 
							||((SchedEvent)CurrGroupElem[k]).dateBegin.Minute!=((SchedEvent)CurrGroupElem[k-1]).dateEnd.Minute
							)
						{
							result[j] = new IValue[5];
							int hour=((SchedEvent)CurrGroupElem[k-1]).dateEnd.Hour;
							int min=((SchedEvent)CurrGroupElem[k-1]).dateEnd.Minute;
							// An end at 23:xx:59 stands for the end of the day and is written as
							// 24:00.
							if(((SchedEvent)CurrGroupElem[k-1]).dateEnd.Hour==23 && ((SchedEvent)CurrGroupElem[k-1]).dateEnd.Second==59)
							{
								min=0;
								hour=24;
							}
							result[j][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[0].CreateValue((object)GroupIndex);
							result[j][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[1].CreateValue((object)hour);
							result[j][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[2].CreateValue((object)min);
							result[j][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[3].CreateValue((object)(int)OccupancyValues.Unoccupied);
							result[j][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[4].CreateValue((object)WOCompiler.CalcDayMask(((SchedEvent)CurrGroupElem[0]).IdArray));
							j++;
						}
						if (((SchedEvent)CurrGroupElem[k]).Value!=((SchedEvent)CurrGroupElem[k-1]).Value)
						{
							result[j] = new IValue[5];
							result[j][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[0].CreateValue((object)GroupIndex);
							result[j][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[1].CreateValue((object)((SchedEvent)CurrGroupElem[k]).dateBegin.Hour);
							result[j][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[2].CreateValue((object)((SchedEvent)CurrGroupElem[k]).dateBegin.Minute);
							result[j][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[3].CreateValue((object)((SchedEvent)CurrGroupElem[k]).Value);
							result[j][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[4].CreateValue((object)WOCompiler.CalcDayMask(((SchedEvent)CurrGroupElem[k]).IdArray));
							j++;
						}
						else
							if(	((SchedEvent)CurrGroupElem[k]).dateBegin.Hour!=((SchedEvent)CurrGroupElem[k-1]).dateEnd.Hour 
							 ||((SchedEvent)CurrGroupElem[k]).dateBegin.Minute!=((SchedEvent)CurrGroupElem[k-1]).dateEnd.Minute
							)
						{
							//if the current status is the same on the next event, we need to
							//create a dummy event that will generate an Invalid, without it, the
							//next day will result not initialized. Setting the status in the Eunit to invalid
							//DIDN'T work. Must be an AnyOf (see documentation)
							result[j] = new IValue[5];
							result[j][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[0].CreateValue((object)GroupIndex);
							result[j][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[1].CreateValue((object)((SchedEvent)CurrGroupElem[k]).dateBegin.Hour);
							result[j][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[2].CreateValue((object)((SchedEvent)CurrGroupElem[k]).dateBegin.Minute);
							result[j][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[3].CreateValue((object)((SchedEvent)CurrGroupElem[k]).Value);
							result[j][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[k]).Fields[4].CreateValue((object)WOCompiler.CalcDayMask(((SchedEvent)CurrGroupElem[k]).IdArray));
							j++;
						}
				}
			}
			//the last event
			result[j] = new IValue[5];
			int LasthourE=((SchedEvent)CurrGroupElem[CurrGroupElem.Count-1]).dateEnd.Hour;
			int LastminE=((SchedEvent)CurrGroupElem[CurrGroupElem.Count-1]).dateEnd.Minute;
			int LastSecsE=((SchedEvent)CurrGroupElem[CurrGroupElem.Count-1]).dateEnd.Second;
			if(LasthourE==23 && LastSecsE==59) 
			{
				LastminE=0;
				LasthourE=24;
			}
			
			//when we are inter-boundaries, this statement will cut out the fact that we are in both the groups
			if(LastSecsE!=1)
			{
				result[j][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[0].CreateValue((object)GroupIndex);
				result[j][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[1].CreateValue((object)LasthourE);
				result[j][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[2].CreateValue((object)LastminE);
				result[j][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[3].CreateValue((object)OccupancyValues.Unoccupied);
				result[j][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[4].CreateValue((object)WOCompiler.CalcDayMask(((SchedEvent)CurrGroupElem[0]).IdArray));
				j++;
			}
			// Pads the group to five records with Invalid entries. The remaining slots of the 25
			// stay null, and callers count only the non-null, non-Invalid entries.
			if(j<5)
			{
				for(;j<5;j++)
				{
					// the standard value for the disabled day event
					result[j] = new IValue[5];
					result[j][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[0].CreateValue((object)GroupIndex);
					result[j][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[1].CreateValue((object)0);
					result[j][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[2].CreateValue((object)0);
					result[j][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[3].CreateValue((object)OccupancyValues.Invalid);
					result[j][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[j]).Fields[4].CreateValue((object)0);
					
				}
			}
			return result;
		}
		/// <summary>
		/// Turns one group's sorted records into events. Each record runs until the next record's
		/// time with its own status. When PreviousStatus is known and groupID is above 0, a leading
		/// event from 0:00 to the first record carries the previous group's status. The last status
		/// is extended to hour 24, or gets a 0:00–0:00:01 marker when it is Unoccupied at 0:00.
		/// </summary>
		private SchedEventCollection DeCompile(ArrayList GroupElem, int groupID, ref int PreviousStatus)
		{
			//
			// AUTOCOMPLETAMENTO DELLE ORE 00:00 
			// sistema il caso in cui il valore si estende per la mezzanotte.
			// in GroupElem recupero inoltre i 4 valori per la costruzione dell
			// evento, calcola anche again minimo per gli eventi in cui è presente il 
			// DayEvent (cioè il calendario)
			// 

			//align the day mask of the group events to the one of the first event
			int OldStatus=-1;
			// Copies the first record's day mask onto every later record, unless that first mask
			// is 0, so the whole group shares one day list.
			foreach (int[] ev in GroupElem)
			{
				if(OldStatus==-1)
				{
					OldStatus=ev[3];
				}
				else
				{
					if(OldStatus!=ev[3] && OldStatus!=0)ev[3]=OldStatus;
				}
			}
			int[] OldEvent;
			int[] CurrEvent=new int[5];
			SchedEventCollection result=new SchedEventCollection();
			System.DateTime LastDate=new DateTime();
			System.DateTime StartDate=new DateTime();
			System.Collections.ArrayList weekdays=new ArrayList();
			int OldValue=255;
			for(int i=0;i<GroupElem.Count;i++)
			{
				if(i==0)
				{
					//add the first event
					CurrEvent=new int[5];
					CurrEvent=((int[])GroupElem[0]);
					OldValue=CurrEvent[2];
					weekdays=WOCompiler.DeCalcDayMask(CurrEvent[3]);
					LastDate=WOCompiler.GetTime((int)this.ResSched.FirstDateTime.Year,(int)this.ResSched.FirstDateTime.Month, (int)this.ResSched.FirstDateTime.Day, CurrEvent[0], CurrEvent[1]);
					if(PreviousStatus !=255 && groupID > 0)
					{
						StartDate=LastDate;
						LastDate=WOCompiler.GetTime((int)this.ResSched.FirstDateTime.Year,(int)this.ResSched.FirstDateTime.Month, (int)this.ResSched.FirstDateTime.Day,0, 0);
						SchedEvent prevTimeEvent=new SchedEvent(LastDate,StartDate,PreviousStatus,weekdays,groupID);
						result.Add(prevTimeEvent);
						LastDate=StartDate;
					}
				}
				else
				{
					OldEvent=CurrEvent;
					CurrEvent=(int[])GroupElem[i];
					StartDate=WOCompiler.GetTime((int)this.ResSched.FirstDateTime.Year,(int)this.ResSched.FirstDateTime.Month, (int)this.ResSched.FirstDateTime.Day, CurrEvent[0], CurrEvent[1]);
					SchedEvent ToEvent=new SchedEvent(LastDate,StartDate,OldValue,weekdays,groupID);
					result.Add(ToEvent);
					OldValue=CurrEvent[2];
					weekdays=WOCompiler.DeCalcDayMask(CurrEvent[3]);
					LastDate=WOCompiler.GetTime((int)this.ResSched.FirstDateTime.Year,(int)this.ResSched.FirstDateTime.Month, (int)this.ResSched.FirstDateTime.Day, CurrEvent[0], CurrEvent[1]);
				}
			}
			// PreviousStatus is passed on only when a closing event is added below; otherwise the
			// next group starts without a carried status.
			PreviousStatus=255;
			if(OldValue!=255 && OldValue!=1) 
			{
				StartDate=WOCompiler.GetTime((int)this.ResSched.FirstDateTime.Year,(int)this.ResSched.FirstDateTime.Month, (int)this.ResSched.FirstDateTime.Day, 24, 0);
				SchedEvent ToEvent=new SchedEvent(LastDate,StartDate,OldValue,weekdays,groupID);
				result.Add(ToEvent);
				PreviousStatus=OldValue;
			}
			else
				if(OldValue==(int)OccupancyValues.Unoccupied && LastDate.Hour==0 && LastDate.Minute==0) 
				{
					//add a 00:00:01 end to extend the all-unoccupied condition
					StartDate=new DateTime(this.ResSched.FirstDateTime.Year,this.ResSched.FirstDateTime.Month, this.ResSched.FirstDateTime.Day, 0, 0, 1);
					SchedEvent ToEvent=new SchedEvent(LastDate,StartDate,OldValue,weekdays,groupID);
					result.Add(ToEvent);
					PreviousStatus=OldValue;
				}
			return result;
		}
		/// <summary>
		/// Fills each null field with a placeholder: group is the slot index divided by five, time
		/// is 0:00, status is 255 and the day mask is 0.
		/// </summary>
		private void Complete(IValue[][] newSchedElem)
		{
			for(int i=0;i<newSchedElem.GetLength(0);i++)
			{
				if(newSchedElem[i][0]==null) newSchedElem[i][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[i]).Fields[0].CreateValue((object)(int)(i/5));
				if(newSchedElem[i][1]==null) newSchedElem[i][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[i]).Fields[1].CreateValue((object)0);
				if(newSchedElem[i][2]==null) newSchedElem[i][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[i]).Fields[2].CreateValue((object)0);
				if(newSchedElem[i][3]==null) newSchedElem[i][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[i]).Fields[3].CreateValue((object)255);
				if(newSchedElem[i][4]==null) newSchedElem[i][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[i]).Fields[4].CreateValue((object)0);
			}
		}
		///
		/// Prepares the System for loading Default Values. ATTENTION! DefaultValues Won't overlap Events acros the boundaries.
		/// 
		private IValue[][] Compile()
		{
			IValue[][] result=new IValue[25][];
			for(int i=0;i<25;i++)
			{
				result[i] = new IValue[5];
				result[i][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[i]).Fields[0].CreateValue((object)(int)(i/5)); //5 events for each group
				result[i][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[i]).Fields[1].CreateValue((object)0);
				result[i][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[i]).Fields[2].CreateValue((object)0);
				result[i][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[i]).Fields[3].CreateValue((object)255);
				result[i][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[i]).Fields[4].CreateValue((object)0);
			}
			return result;
		}
		/// <summary>
		/// A record is empty when its hour field is null, its status is 255 or its day mask is 0.
		/// </summary>
		private bool IsEventNull(IValue Event)
		{
			bool isNull=false;
			if((INumericValue)((IStructValue)Event).Fields[1]==null)
			{
				isNull=true;
			}
			else
			{
				INumericValue Hour=(INumericValue)((IStructValue)Event).Fields[1];
				INumericValue Mins=(INumericValue)((IStructValue)Event).Fields[2];
				IEnumValue Value=(IEnumValue)((IStructValue)Event).Fields[3];
				IEnumValue dayCalendar=(IEnumValue)((IStructValue)Event).Fields[4];
				if((int)Value.ToNumeric()==(int)255 || (int)dayCalendar.ToNumeric()==0)isNull=true;
			}
			return isNull;
		}
		private int CountNotNullEvent(IValue SchedulerValue)
		{
			int result=0;
			foreach(IValue ev in ((IStructValue)SchedulerValue).Fields)
			{
				if(IsEventNull(ev)==false)result++;
			}
			return result;
		}
		#endregion
			/// <summary>
			/// Per-group export state for five groups: how many records each group has, the records
			/// themselves, and a flag set when a group needs more than five.
			/// </summary>
			private struct ExportInfo
			{
				public bool[] suspect;
				public int[] counter;
				public IValue[][][] eventArray;
				public ExportInfo(int n)
				{
					suspect=new bool[n];
					counter=new int[n];
					eventArray=new IValue[n][][];
				}
				public string GetErrMsg()
				{
					string result="";
					for(int i=0;i<suspect.Length;i++)
					{
						if(suspect[i]==true)
							result+=" - the group has "+counter[i]+" events;\n";
					}
					return result;
				}
				/// <summary>
				/// Shifts the group's records one slot left and nulls the freed last slot.
				/// </summary>
				public void RemoveFirstEvent(int gr)
				{
					counter[gr]--;
					int i=0;
					for(i=0;i<counter[gr];i++)eventArray[gr][i]=eventArray[gr][i+1];
					eventArray[gr][i]=null;
				}
				/// <summary>
				/// Does nothing when the first record is already Unoccupied. Otherwise it shifts
				/// the records right and writes a 0:00 record with status 1, copying the group
				/// number and day mask from the record that was first. A group with 3 records then
				/// has 4.
				/// </summary>
				public void AddAnEventAt00(int gr)
				{
					IValue[] aux=eventArray[gr][0];
					if(((IEnumValue)aux[3]).ToState().Value==(int)OccupancyValues.Unoccupied)return;
					eventArray[gr][counter[gr]]=new IValue[5];
					counter[gr]++;
					for(int i=counter[gr]-1;i>0;i--)
						eventArray[gr][i]=eventArray[gr][i-1];
					aux=eventArray[gr][1];
					eventArray[gr][0]=new IValue[5];
					eventArray[gr][0][0] = aux[0].Type.CreateValue((object)( (INumericValue)aux[0]).ToNumeric() ); 
					eventArray[gr][0][1] = aux[1].Type.CreateValue((object)0);
					eventArray[gr][0][2] = aux[2].Type.CreateValue((object)0);
					eventArray[gr][0][3] = aux[3].Type.CreateValue((object)1);
					eventArray[gr][0][4] = aux[4].Type.CreateValue((object)((IEnumValue)aux[4]).ToState());
				}
				/// <summary>
				/// Counts the leading groups that have a record array, stopping at the first group
				/// without one.
				/// </summary>
				public int GetDefinedGroupNumber()
				{
					int result=0;
					for(result=0;result<eventArray.GetLength(0); result++ )
					{
						if(eventArray[result]==null)break;
					}
					return result;
				}
				public string GetInconsistencyMsg(GroupGrid grid)
				{
					string result="";
					return result;
				}
			}
		
	//--------------------------------------------------
	private IValue[][] _loadSchedulerEvents(ExportInfo ei)
	{
		IValue[][] result=new IValue[25][];
		int i=0;
		for( ;i<25;i++)
		{
			result[i]=new IValue[5];
		}
		for(int gr=0, j=0;j<5;j++)
		{
			for(int ev=0;ev<ei.counter[j];ev++)
			{
				result[gr++]=ei.eventArray[j][ev];
			}
			gr+=(5-ei.counter[j]);
		}
		return result;
	}

	/// <summary>
	/// Creates the array on first use, sized to DefSchedVal's field count, then copies events from
	/// slot group*5 onward until the first null entry.
	/// </summary>
	private IValue[][] _loadSchedulerEvents(IValue[][] newSchedElem, IValue[][] events, int group)
	{
		if(newSchedElem==null)
		{
			newSchedElem=new IValue[DefSchedVal.Fields.Count][];
			int i=0;
			for(;i<DefSchedVal.Fields.Count;i++)
			{
				newSchedElem[i] = new IValue[5];
			}
		}
		int gr=group*5;
		foreach(IValue[] newEvents in events)
		{
			if(newEvents==null)break;
			newSchedElem[gr]=newEvents;
			gr++;
		}
		return newSchedElem;
	}
	/// <summary>
	/// Selects the events whose day mask equals GroupID and returns them sorted by start. Here the
	/// day mask itself identifies the group.
	/// </summary>
	private ArrayList _getGroupEvents(int GroupID, SchedEventCollection events)
	{
		ArrayList result=new ArrayList();
		//inserting events in time order
		foreach(SchedEvent ev in events)
		{
			if(WOCompiler.CalcDayMask(ev.IdArray)==GroupID)
			{
				bool found=false;
				//create a group of events that contains events of the same GroupId, and sort them.
				for(int i=0;i<result.Count;i++)
				{
					if(ev.dateBegin<((SchedEvent)result[i]).dateBegin)
					{
						result.Insert(i,ev);
						found=true;
						break;
					}
				}
				if(found==false)result.Add(ev);
			}
		}
		return result;
	}
	/// <summary>
	/// Returns the day mask of the first event whose mask is not yet loaded and records it as
	/// loaded. It returns -1 once every mask has been loaded.
	/// </summary>
	private int _getGroupToLoad(ArrayList LoadedGroupID,SchedEventCollection events)
	{
		int result=-1;
		int idx;
		foreach(SchedEvent ev in events)
		{
			idx=WOCompiler.CalcDayMask(ev.IdArray);
			if(!LoadedGroupID.Contains(idx))
			{
				result=idx;
				LoadedGroupID.Add(result);
				break;
			}
			else result=-1;
		}
		return result;
	}
	/// <summary>
	/// Counts records per group number, stopping at the first null entry, and returns true as soon
	/// as any group has more than five.
	/// </summary>
	private bool checkTheLimits(IValue[][]TempSchedElem)
	{
		int[] counter= new int[]{0,0,0,0,0};
		bool exceed=false;
		foreach(IValue[] Val in TempSchedElem)
		{
			if(Val==null)break;
			int groupIdx=(int)((INumericValue)Val[0]).ToNumeric();
			counter[groupIdx]++;
			if(counter[groupIdx]>5)
			{
				exceed=true;
				break;
			}
		}
		return exceed;
	}
		#region scheduler properties related functions
		// --- SCHEDULER PROPERTIES ---
		protected virtual void RecalcCellWidth()
		{
			Size CellRect=this.ClientSize;
			double aux=(CellRect.Width-GridWidth-ResSched.ResourceWidth)/TimeCellNumber;
			int newCellWidth=(int)Math.Round(aux,0);
			if(newCellWidth<5) newCellWidth=5;

			int newRowHeight=(int)Math.Round((double)(UCHeight-50)/Lines,0);
			int newWidth=newCellWidth*TimeCellNumber+GridWidth+ResSched.ResourceWidth;
			int newHeight=newRowHeight*Lines+50;
			ResSched.CellWidth=newCellWidth;
			ResSched.RowHeight=newRowHeight;
			base.Size=new Size(newWidth, newHeight);
		}
		/// <summary>
		/// Opens a modal dialog at the click point offset by this control's location and its
		/// parent's location. Then it rebuilds WeekEvents from the edited appointment.
		/// </summary>
		private void _fineTuning(Appointment ap)
		{
			if(ap!=null)
			{
				Form f=new EventFineTuning(ap);
				int x=this.clickPoint.X +this.Location.X+this.Parent.Location.X;
				int y=this.clickPoint.Y +this.Location.Y+this.Parent.Location.Y;
				f.Location=new Point(x,y);
				f.ShowDialog();
				Rebuild_SchedEventCollection();
			}
		}
		
		//controlla che le eunits non sforino i 25 eventi totali e/o i 5 eventi per gruppo consentiti dai vincoli
		//di visualizzazione.
		private OccupancyScheduler.ExportInfo _calculateExportInfo(SchedEventCollection EvCol)
		{
			ExportInfo result=new ExportInfo(5);
			int GroupID=0;
			ArrayList LoadedGroupID=new ArrayList();
			int GroupIndex=0;

			
			ArrayList GroupEvents;
			IValue[][] events;
			int j;
			
			do
			{
				GroupID=_getGroupToLoad(LoadedGroupID,EvCol);
				if(GroupID==-1)break;
				GroupEvents=_getGroupEvents(GroupID,EvCol);
				events=Compile(GroupEvents,GroupIndex);
				j=0;
				foreach(IValue[] eu in events)
				{
					if(eu!=null && ((IEnumValue)eu[3]).ToState().Value!=(int)OccupancyValues.Invalid)j++;
				}
				result.counter[GroupIndex]=j;
				// Allocates at least seven slots, leaving room for AddAnEventAt00 to insert extra
				// records without resizing.
				result.eventArray[GroupIndex]=new IValue[j>6?j+1:7][];
				for(int i=0;i<j;i++)result.eventArray[GroupIndex][i]=new IValue[5];
				for(int i=0;i<j;i++)
				{
					result.eventArray[GroupIndex][i]=events[i];
				}
				GroupIndex++;
			}
			while(GroupID!=-1);

			for(int gr=0;gr<result.GetDefinedGroupNumber();gr++)
			{
				int endingAtMidnight=groupGrid.GetEventEndingAtMidnight(gr,WeekEvents);
				int startingAtMidnight=groupGrid.GetEventStartingAtMidnight(gr,WeekEvents);
				bool hasContiguousDays=groupGrid.HasContiguousDays(gr);
				bool containsHoliday=groupGrid.ContainsHoliday(gr);
				bool containsSunday=groupGrid.ContainsSunday(gr);
				bool containsMonday=groupGrid.ContainsMonday(gr);

				// A 0:00 record is needed when the group ends at midnight on contiguous days
				// without starting at midnight, or when it includes the holiday but does not start
				// at midnight.
				if((endingAtMidnight>=0 
					&& startingAtMidnight==(int)-1
					&& hasContiguousDays==true
					) || (containsHoliday==true
						&& startingAtMidnight==(int)-1
						))
				{
						result.AddAnEventAt00(gr);
				}

				// A group that includes Sunday also gives the Monday group a 0:00 record if Monday
				// does not start at midnight.
				if(containsSunday==true)
				{
					int indexMon=this.groupGrid.SearchForMonday();
					if(indexMon>=0)
					{
						int mondayStartingAtMidnight=groupGrid.GetEventStartingAtMidnight(indexMon,WeekEvents);
						if(mondayStartingAtMidnight==(int)-1)result.AddAnEventAt00(indexMon);
					}
				}
				

				
				// Processing stops at the first group with no records.
				if(result.counter[gr]==0)
				{
					break;
				}
				// lh is the hour of the last record. f0 is the first record's hour plus minute,
				// which is 0 only at 0:00.
				int lh=int.Parse(result.eventArray[gr][result.counter[gr]-1][1].ToString());
				int f0=int.Parse(result.eventArray[gr][0][1].ToString())
					+int.Parse(result.eventArray[gr][0][2].ToString());
				// A last record at 24:00 is dropped. If the next non-empty group starts at 0:00,
				// this group gets a 0:00 record unless it already starts there. When that next
				// group begins with the previous status and its first two records fall at the same
				// time, its first record is removed. Otherwise the next group gets the 0:00
				// record.
				if(lh==24)
				{
					int iPrev=result.counter[gr]-2;
					result.counter[gr]--;
					result.eventArray[gr][result.counter[gr]]=null;
					if(iPrev>=0)
					{
						string prevStatus=result.eventArray[gr][iPrev][3].ToString();

						//guardiamo il primo evento dei successivi gruppi
						int i;
						for(i=(gr+1);i<5;i++)if(result.counter[i]>0)break;
						
						if(i<5)
						{
							int f1=int.Parse(result.eventArray[i][0][1].ToString())
								+int.Parse(result.eventArray[i][0][2].ToString());
							IEnumValue val=(IEnumValue)result.eventArray[i][0][3];
							if(f1==0)
							{
								if(f0!=0)
								{
									result.AddAnEventAt00(gr);
								}

								if(val.ToString()==prevStatus)
								{
									if(((INumericValue)result.eventArray[i][0][1]).ToNumeric()
										+((INumericValue)result.eventArray[i][0][2]).ToNumeric()
										==((INumericValue)result.eventArray[i][1][1]).ToNumeric()
										+((INumericValue)result.eventArray[i][1][2]).ToNumeric())
									{
										result.RemoveFirstEvent(i);
									}
								}
							}
							else
							{
								result.AddAnEventAt00(i);
							}
						}
					}
				}
			}
			
			
			
			for(int gr=0;gr<5;gr++)
				if(result.counter[gr]>5) result.suspect[gr]=true;
			return result;
		}
		/// <summary>
		/// Returns an empty string when the collection fits. A group over five gives a message,
		/// with each later such group replacing it, and a total over 25 replaces it with the total.
		/// </summary>
		protected virtual string _exceedLimits(ExtendedAppointment ap,SchedEventCollection EvCol)
		{
			ExportInfo ev=_calculateExportInfo(EvCol);
			string result="";
			int MaxNumEveGroup=5;
			int Count=0;
			for(int i=0; i<ev.counter.Length;i++)
			{
				int temp=ev.counter[i];
				if(temp>MaxNumEveGroup)
					result="- the group has "+temp+" events;\n";
				Count+=temp;
			}

			if(Count>25)result="- the events are "+Count+"\n";
			return result;
		}
		#endregion

		
	//________________
	private void ResSched_KeyDown(object sender, KeyEventArgs e)
	{
		// The Delete key removes every selected appointment.
		if(e.KeyCode == System.Windows.Forms.Keys.Delete)
		RemoveEvents();
	}

	}
	
}
