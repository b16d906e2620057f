using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using ComponentGo.Calendars;

using JALBERIO.Common.Types;
using JALBERIO.Common.Utilities;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.UI.Editors.Items.Schedulers
{
	public class OccupancyScheduler: UserControl, IScheduler
	{
		private string _title;
		private Size _defSize;
		
		private enum Resources{Mo, Tu, We, Th, Fr, Sa, Su, Ho};
		/// <summary>
		/// The TimeResolution setter maps these members to 24, 48, 144 and 288 cells per day;
		/// TenMinutes is pinned to 3, so FiveMinutes is 4.
		/// </summary>
		private enum MyTimeResolution {  One, Half, TenMinutes = 3, FiveMinutes };

		/// <summary>
		/// Starts at Half to match the initial TimeCellNumber of 48.
		/// </summary>
		private MyTimeResolution InternalTimeResolution = MyTimeResolution.Half;
		/// <summary>
		/// Set on every mouse press over the scheduler. It is shifted into this control's
		/// coordinates and used to place the status menu and the fine tuning dialog.
		/// </summary>
		private Point clickPoint;
		/// <summary>
		/// SchedEvent copy of the current appointments, cleared and refilled by
		/// Rebuild_SchedEventCollection after every edit; NewValue compiles from it.
		/// </summary>
		internal SchedEventCollection WeekEvents;
		
		/// <summary>
		/// ResStatus, ResValue and ResColor are parallel: menu item index i selects label
		/// ResStatus[i], status code ResValue[i] and color ResColor[i]. ResColor may be longer than
		/// the other two, as in the default constructor (three colors, two statuses).
		/// </summary>
		protected string[] ResStatus;
		protected int[] ResValue;
		protected Color[] ResColor;
		/// <summary>
		/// Current row count returned by Lines; the Lines setter compares against it to decide
		/// whether the resources must be rebuilt.
		/// </summary>
		private int ResNum = 4;
		/// <summary>
		/// Kept at Lines * 20 + 47 by the Lines setter; RecalcCellWidth derives the row height from
		/// it.
		/// </summary>
		protected int UCHeight = 128;
		/// <summary>
		/// Horizontal space kept for groupGrid to the left of ResSched; subtracted in every width
		/// calculation.
		/// </summary>
		protected int GridWidth = 128;
		/// <summary>
		/// Number of time cells across one day; RecalcCellWidth divides the free width by it.
		/// </summary>
		protected int TimeCellNumber = 48;

		protected ResourceScheduler ResSched;
		private bool isHideHoliday = false;

		/// <summary>
		/// Value last given to DefaultValue; its Type provides the field types for every value that
		/// Compile, Complete and NewValue create.
		/// </summary>
		protected IStructValue DefSchedVal;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.ContextMenu EventContextMenu;
		internal GroupGrid groupGrid;
		private System.Windows.Forms.ContextMenu StatusContextMenu;

		/// <summary>
		/// Compile result per day group: counter[g] is the number of real events in group g,
		/// eventArray[g] holds them in order, and suspect[g] marks groups with more than five
		/// events.
		/// </summary>
		private struct ExportInfo
		{
			public bool[] suspect;
			public int[] counter;
			public IValue[][][] eventArray;

			public ExportInfo(int n)
			{
				suspect = new bool[n];
				counter = new int[n];
				eventArray = new IValue[n][][];
			}

			/// <summary>
			/// Builds one line per suspect group; NewValue treats an empty string as within limits.
			/// </summary>
			public string GetErrMsg()
			{
				string msg = "";
				for(int i =0; i<suspect.Length; i++) 
					if (suspect[i])
						msg += " - the group has " + counter[i] + " events;\n";
				return msg;
			}

			/// <summary>
			/// Drops the head event of group gr by shifting the rest left. Example: counter 3
			/// becomes 2, slots 0 and 1 take the old slots 1 and 2, and slot 2 is set to null.
			/// </summary>
			public void RemoveFirstEvent(int gr)
			{
				counter[gr]--;
				int ev = 0;
				for(ev = 0; ev < counter[gr]; ev++)
					eventArray[gr][ev] = eventArray[gr][ev+1];
				eventArray[gr][ev] = null;
			}

			/// <summary>
			/// Inserts at the head of group gr an event at 00:00 with status 1 that copies the
			/// group and day mask of the current head. It does nothing if the head already has
			/// status 1, so repeated calls do not stack. It needs one free slot past counter, which
			/// _calculateExportInfo reserves when it sizes eventArray.
			/// </summary>
			public void AddAnEventAt00(int gr)
			{
				IValue[] ev = eventArray[gr][0];

				if (((INameValueCouple<int, string>)((IEnumValue)ev[3]).ToState()).Value == 1)
					return;
				// Adds a slot at the end, then shifts every event right by one; the old head ends
				// up at index 1 and slot 0 is then replaced.
				eventArray[gr][counter[gr]] = new IValue[5];
				counter[gr]++;
				// shift di n-1
				for(int j=counter[gr]-1; j>0; j--)
					eventArray[gr][j] = eventArray[gr][j-1];
				// nuovo evento
				ev = eventArray[gr][1];
				// New head fields: group copied from the old head, hour 0, minute 0, status 1, day
				// mask state copied.
				eventArray[gr][0] = new IValue[5];
				eventArray[gr][0][0] = ev[0].Type.CreateValue(((INumericValue)ev[0]).ToNumeric());
				eventArray[gr][0][1] = ev[1].Type.CreateValue(0);
				eventArray[gr][0][2] = ev[2].Type.CreateValue(0);
				eventArray[gr][0][3] = ev[3].Type.CreateValue(1);
				eventArray[gr][0][4] = ev[4].Type.CreateValue(((IEnumValue)ev[4]).ToState());
			}

			/// <summary>
			/// Counts the leading non-null group arrays. _calculateExportInfo fills groups from
			/// index 0 upward, so this is the number of compiled groups.
			/// </summary>
			public int GetDefinedGroupNumber()
			{
				int gr = 0;
				for (gr = 0; gr < eventArray.GetLength(0); gr++)
				{
					if (eventArray[gr] == null)
						break;
				}
				return gr;
			}

			public string GetInconsistencyMsg(GroupGrid grid)
			{
				string msg = "";
				return msg;
			}
		};

		/// <summary>
		/// Default setup with two statuses (codes 0 and 3) and three colors. Init leaves ResNum at
		/// 4, so assigning Lines = 5 differs from it and rebuilds five resource rows;
		/// RecalcCellWidth then snaps the control size to whole cells.
		/// </summary>
		public OccupancyScheduler()
		{
			ResStatus = new string[]{"Occupied", "Standby"};
			ResValue = new int[]{ 0, 3};
			ResColor = new Color[]{Color.LightBlue, Color.LightCoral, Color.LightSeaGreen};
			OccupancyScheduler_Init();

			// righe di default per compatibilitÓ
			Lines = 5;
			RecalcCellWidth();
		}

		/// <summary>
		/// The caller supplies the parallel status arrays, which must have the same length. Lines
		/// is not assigned, so the four designer rows remain.
		/// </summary>
		public OccupancyScheduler(string[] ResourceStatus, int[] ResourceValue)
		{
			ResStatus = ResourceStatus;
			ResValue = ResourceValue;
			ResColor = new Color[]{Color.LightBlue, Color.LightCoral, Color.LightSeaGreen};
			// Only when there are more codes than the three default colors are colors derived from
			// the codes; otherwise the default colors are used in order.
			if (ResValue != null && ResValue.Length > ResColor.Length)
				InitColors();
			OccupancyScheduler_Init();
		}

		/// <summary>
		/// Order matters: InitializeComponent creates groupGrid, ResSched and the menus before they
		/// are used, and ContextMenu_Init reads ResStatus, so callers must set ResStatus before
		/// calling this.
		/// </summary>
		private void OccupancyScheduler_Init()
		{
			InitializeComponent();

			string[] dayStr = new string[8];
			DateTime dt;
			// Seven consecutive dates starting on a Monday give the upper-case first letter of
			// each weekday name in the current culture, Monday first; the eighth column is the
			// holiday column "H".
			for(int i = 0; i<7; i++)
			{	
				dt = new DateTime(2005, 6, 6+i); // il 6 Ŕ un lunedý
				dayStr[i] = dt.ToString("dddd").Substring(0, 1).ToUpper();
			}
			dayStr[7] = "H";
			groupGrid.DayLabels = dayStr;

			// Event collection created with a zero TimeSpan, the same as the collections built in
			// _simulateAddEvent.
			WeekEvents = new SchedEventCollection(new TimeSpan(0));

			foreach (Resource ri in ResSched.Resources)
				ri.ForceEmpty = false;
			ContextMenu_Init();

			//init variabili per il ridimensionamento
			ResNum = 4;
			UCHeight = 128;
			GridWidth = 128;
		}

		/// <summary>
		/// Rebuilds both menus from ResStatus. Submenu item Index equals the array index, which the
		/// click handlers use to pick ResValue and ResColor. "Change Status" is added only when
		/// there is more than one status, while StatusContextMenu always has its "Status" submenu
		/// at index 0, which the mouse and default handlers inspect.
		/// </summary>
		protected void ContextMenu_Init()
		{
			EventContextMenu.MenuItems.Clear();
			StatusContextMenu.MenuItems.Clear();
			MenuItem[] mItem1 = new MenuItem[ResStatus.Length];
			MenuItem[] mItem2 = new MenuItem[ResStatus.Length];
			for (int i = 0; i< ResStatus.Length; i++)
			{
				mItem1[i] = new MenuItem(ResStatus[i]);
				mItem2[i] = new MenuItem(ResStatus[i]);
				mItem1[i].Click += new System.EventHandler(this.MenuItemStatus_Select);
				mItem2[i].Click += new System.EventHandler(this.MenuStatus_Select);
			}
			StatusContextMenu.MenuItems.Add("Status", mItem2);
			if (mItem1.Length > 1)
				EventContextMenu.MenuItems.Add("Change Status", mItem1);
			EventContextMenu.MenuItems.Add("Remove Event", new EventHandler(MenuItemRemove_Select));
			EventContextMenu.MenuItems.Add("Fine Tuning", new EventHandler(MenuItemFineTuning_Select));
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing && (components != null)) 
				components.Dispose();
			base.Dispose(disposing);
		}

		/// <summary>
		/// These three properties return ResSched, groupGrid and WeekEvents.
		/// </summary>
		private ResourceScheduler Current
		{
			get { return ResSched; }
		}

		private GroupGrid CurrentGroupGrid
		{
			get { return groupGrid; }
		}

		private SchedEventCollection CurrentEventCollection
		{
			get { return WeekEvents; }
		}

		/// <summary>
		/// Each known value sets the cell count and the scheduler's resolution, recomputes the cell
		/// width, and assigns Size to itself so that the hiding Size setter below resizes ResSched.
		/// Any other value leaves the current state unchanged.
		/// </summary>
		private MyTimeResolution TimeResolution
		{
			get { return InternalTimeResolution; }
			set {
				switch(value)
				{
					case (MyTimeResolution.One):
						TimeCellNumber = 24;
						InternalTimeResolution = value;
						ResSched.HoursResolution = HoursResolutions.One;
						RecalcCellWidth();
						this.Size = this.Size;
						break;
					case (MyTimeResolution.Half):
						TimeCellNumber = 48;
						InternalTimeResolution = value;
						ResSched.HoursResolution = HoursResolutions.Half;
						RecalcCellWidth();
						this.Size = this.Size;
						break;
					case (MyTimeResolution.TenMinutes):
						TimeCellNumber = 144;
						InternalTimeResolution = value;
						ResSched.HoursResolution = HoursResolutions.Ten;
						RecalcCellWidth();
						this.Size = this.Size;
						break;
					case (MyTimeResolution.FiveMinutes):
						TimeCellNumber = 288;
						InternalTimeResolution = value;
						ResSched.HoursResolution = HoursResolutions.Five;
						RecalcCellWidth();
						this.Size = this.Size;
						break;
					default:
						value = InternalTimeResolution;
						break;
				}
			}
		}

		/// <summary>
		/// True shows seven day columns, hiding the eighth holiday column; the row count stays at
		/// Lines.
		/// </summary>
		public virtual bool HideHoliday
		{
			get
			{
				return isHideHoliday;
			}
			set
			{
				isHideHoliday = value;
				if (isHideHoliday)
				{
					groupGrid.GridSize = new Size(7, Lines);
				}
				else
				{
					groupGrid.GridSize = new Size(8, Lines);
				}
			}
		}

		/// <summary>
		/// Clamps to 1..8. Example: 5 gives UCHeight 147. Resources are cleared and recreated only
		/// when the count changes, and ResNum is updated last so that this comparison uses the old
		/// count.
		/// </summary>
		public virtual int Lines
		{
			get { return ResNum; }
			set
			{
				if (value < 1)	value = 1;
				if (value > 8)  value = 8;
				UCHeight = value * 20 + 47;
				if (isHideHoliday)
				{
					groupGrid.GridSize = new Size(7, value);
				}
				else
				{
					groupGrid.GridSize = new Size(8, value);
				}
				if (value != ResNum)
				{
					ResSched.Resources.Clear();
					for	(int i=0; i<value; i++)
					{
						ResSched.Resources.Add(new Resource("Resource"));
					}
				}
				// This assignment goes through the Size property below, which resizes ResSched
				// from the control's current width and height.
				this.Size = new Size(this.Size.Width, UCHeight);
				ResNum = value;
			}
		}
		
		/// <summary>
		/// Hides Control.Size. The setter only resizes ResSched to the control width minus
		/// GridWidth and the height minus 3; the control's own size is set in RecalcCellWidth
		/// through base.Size.
		/// </summary>
		public new Size Size
		{
			get { return base.Size; }
			set {
				ResourceScheduler rs = ResSched;
				rs.Size = new Size(this.Width - GridWidth, this.Height - 3);
			}
		}

		/// <summary>
		/// Title and DefaultContainerSize are read-only here and are filled through setTitle and
		/// setSize.
		/// </summary>
		public string Title{ get { return _title;} }
		public Size DefaultContainerSize { get{ return _defSize;} }

		public string[] DayLabels {set{ groupGrid.DayLabels = value;}}

		/// <summary>
		/// The setter does nothing in this class; derived controls can override it.
		/// </summary>
		public virtual string[] DayNames
		{
			set
			{
			}
		}

		/// <summary>
		/// Menus are rebuilt so that their labels follow the new array.
		/// </summary>
		public string[] StatusLabel
		{
			get { return ResStatus;}
			set
			{
				ResStatus = value;
				ContextMenu_Init();
			}
		}

		/// <summary>
		/// Colors are regenerated from the new codes before the menus are rebuilt.
		/// </summary>
		public int[] StatusValue
		{
			get { return ResValue;}
			set
			{
				ResValue = value;
				InitColors();
				ContextMenu_Init();
			}
		}

		/// <summary>
		/// Codes 0, 3 and 2 get fixed colors; any other code gets an opaque color derived from its
		/// index. Example: index 1 gives FromArgb(255) = pure blue, and index 0 gives black.
		/// </summary>
		protected virtual void InitColors()
		{
			ResColor = new Color[ResValue.Length];
			for(int i=0; i<ResValue.Length; i++)
			{
				switch(ResValue[i])
				{
					case 0:
						ResColor[i] = Color.LightBlue;
						break;
					case 3:
						ResColor[i] = Color.LightCoral;
						break;
					case 2: // stbSetback
						ResColor[i] = Color.Goldenrod;
						break;
					default:
						ResColor[i] = Color.FromArgb(255, Color.FromArgb(i*255));
						break;
				}
			}
		}

		/// <summary>
		/// Assigned directly, so the caller must keep its length at least that of ResStatus.
		/// </summary>
		public Color[] StatusColor
		{
			get { return ResColor;}
			set
			{
				ResColor = value;
				ContextMenu_Init();
			}
		}

		/// <summary>
		/// The getter rebuilds WeekEvents from the screen, compiles it and returns a new value of
		/// DefSchedVal's type; it throws SchedulerException when any group needs more than five
		/// events.
		/// </summary>
		public virtual IValue NewValue
		{
			get
			{
				// Tells the grid whether the events of its last defined day end at midnight,
				// before WeekEvents is rebuilt.
				groupGrid.ManageTheUndefinedDays(WeekEvents.IsDayEndingAtMidnigth(groupGrid.LastDefinedDay()));
				//concatenazioni adiacenti
				Rebuild_SchedEventCollection();
				// eventi totale
				WOCompiler.AddEventsForVoidGroups(this, WeekEvents);

				IValue[][] NewSchedElem					= null;
				IValue[][] oneGroup						= null;

				// With no events, one block of 25 empty events (status 255, group i / 5) is loaded
				// from slot 0.
				if (WeekEvents.Count == 0)
				{
					oneGroup = Compile();
					NewSchedElem = _loadSchedulerEvents(NewSchedElem, oneGroup, 0);
				}				
				else
				{
					// Compiles each distinct day mask into one group, numbered in the order the
					// masks are first found.
					ExportInfo ei = _calculateExportInfo(WeekEvents);

					// avvisi
					string msg = ei.GetErrMsg();
					// A non-empty message means a group has more than five events, and the value
					// is rejected with an exception.
					if (msg != "")
					{
						msg = "The number of events exceeds the limits:\n" + msg;
						throw new SchedulerException(msg);
					}
					
					msg = ei.GetInconsistencyMsg(groupGrid);
					if (msg != "")
					{
						msg = "Warning:\n" + msg;
						MessageBox.Show(msg, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
					}
					// Group g's events land in slots 5g onward; this relies on no group exceeding
					// five, which was checked above.
					NewSchedElem = _loadSchedulerEvents(ei);
				}


				// Fills every field still null with an empty event, so the struct always has a
				// full set of fields.
				Complete(NewSchedElem);

				IValue retVal;
				object NewSchedVal = new CSchedulerValues(DefSchedVal.Type as IStructType, NewSchedElem);
				retVal = DefSchedVal.Type.CreateValue(NewSchedVal);
				return retVal;
			}
		}

		/// <summary>
		/// The setter rejects types that WOCompiler.checkType refuses with InvalidCastException.
		/// Otherwise it replaces all appointments with the decoded events and selects the first
		/// hour of the day.
		/// </summary>
		public virtual IValue DefaultValue
		{
			get { return DefSchedVal; }
			set
			{
				int PreviousStatus = 255;
				if (WOCompiler.checkType(value.Type))
				{
					int currGroupIndex					= -1;
					SchedEventCollection tempWeekEvents = new SchedEventCollection();
					SchedEventCollection RetEvents		= new SchedEventCollection();
					ArrayList idArray					= new ArrayList();
					ArrayList CurrGroupElem				= new ArrayList();
					DefSchedVal = (IStructValue)value;

					if (DefSchedVal != null)
					{
						// This one type ID switches the editor to seven day columns.
						if (DefSchedVal.Type.ID == "SNVT_40051")
						{
							HideHoliday = true;
						}

						WeekEvents.Clear();
						ResSched.Appointments.Clear();
				

						// Each pass picks, in field order, the first field whose group number plus
						// one has not been seen yet, then decodes that whole group. The loop ends
						// when a pass finds no new group, so every distinct group is decoded
						// exactly once.
						do
						{
							//seleziona il gruppo
							currGroupIndex = -1;
							foreach (IValue Event in DefSchedVal.Fields)
							{
								IStructValue CurrEvent				= (IStructValue)Event;
								INumericValue currGroup				= (INumericValue)CurrEvent.Fields[0];
								if (!idArray.Contains((int)currGroup.ToNumeric() + 1))
								{
									currGroupIndex = (int)currGroup.ToNumeric()+1;
									idArray.Add(currGroupIndex);
									break;
								}
								currGroupIndex = -1;		
							}
							
							// Collects the selected group's events sorted by minutes since
							// midnight. An event is inserted before the first strictly later one,
							// so events with equal times keep their field order.
							if(currGroupIndex!=-1)
							{
								CurrGroupElem.Clear();
								///seleziona gli eventi del gruppo selezionato
								foreach (IValue Event in DefSchedVal.Fields)
								{
									IStructValue CurrEvent			=(IStructValue)Event;
									INumericValue currGroup			= (INumericValue)CurrEvent.Fields[0];
									if (currGroupIndex == (int)currGroup.ToNumeric()+1)
									{
										// The first null event of this group (missing hour, status
										// 255 or mask 0) ends collection for the group.
										if (IsEventNull(CurrEvent)) break;
										INumericValue hour			= (INumericValue)CurrEvent.Fields[1];
										INumericValue minute		= (INumericValue)CurrEvent.Fields[2];
										IEnumValue status			= (IEnumValue)CurrEvent.Fields[3];
										IEnumValue weekdays			= (IEnumValue)CurrEvent.Fields[4];
										// Layout of each entry: [hour, minute, status, day mask,
										// minutes since midnight]. Example: 07:30 gives 450 as the
										// sort key.
										int[] inputSched = {(int)hour.ToNumeric(), (int)minute.ToNumeric(), status.ToNumeric(), weekdays.ToNumeric(), (int)hour.ToNumeric() * 60 + (int)minute.ToNumeric()};

										if (CurrGroupElem.Count == 0)
										{
											CurrGroupElem.Add(inputSched);
										}
										else // ordina
										{
											bool flag = false;
											for (int i = 0; i < CurrGroupElem.Count; i++)
											{
												if ((int)inputSched[4] < ((int[])CurrGroupElem[i])[4])
												{
													CurrGroupElem.Insert(i, inputSched);
													flag = true;
													break;
												}
											}
											if (! flag)
												CurrGroupElem.Add(inputSched);
										}
									}
								}

								tempWeekEvents = DeCompile(CurrGroupElem, currGroupIndex, ref PreviousStatus);

								foreach(SchedEvent se in tempWeekEvents)
								{
									if (se.Value==255 || (se.Value==1 && se.dateEnd.Second!=1))
										continue;
									if (se.IdArray.Count>0)
										RetEvents.Add(se);
								}
							}
						}while(currGroupIndex!=-1);	
					}
					// Not week view, so each day group is drawn on its own row, in the order the
					// groups appear.
					Gen_AppCollfromEventColl(RetEvents, ResSched, groupGrid,false);

					// occupato sempre sul primo giorno
					ResSched.SelectedDateBegin = new DateTime(2000, 01, 01, 00, 00, 00); 
					ResSched.SelectedDateEnd= new DateTime(2000, 01, 01, 01, 00, 00);
					ResSched.EnsureSelectionVisible();
				}
				else
				{
					string msg = "Valid types for Week Occupancy Scheduler are 40050 and 40051";
					throw new System.InvalidCastException(msg);
				}
			}
		}

		private void InitializeComponent()
		{
			Resource res1 = new Resource("Res1");
			Resource res2 = new Resource("Res2");
			Resource res3 = new Resource("Res3");
			Resource res4 = new Resource("Res4");

			this.groupGrid = new JALBERIO.UI.Editors.Items.Schedulers.GroupGrid();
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
			this.groupGrid.OnGroupGrid_Changed += new JALBERIO.UI.Editors.Items.Schedulers.GroupGrid.GroupGrid_ChangedHandler(this.OnGroupGrid_Change);

			this.ResSched.AccessibleRole = System.Windows.Forms.AccessibleRole.Grip;
			this.ResSched.AllowOverlap = false;
			this.ResSched.AmPmMode = ComponentGo.Calendars.AmPmMode.Hidden;
			this.ResSched.CellWidth = 11;
			this.ResSched.DateFont = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.ResSched.DateLabelFormat = " ";
			this.ResSched.EnableEditInPlace = false;
			this.ResSched.FirstDateTime = new System.DateTime(2000, 1, 1, 0, 0, 0, 0);
			this.ResSched.FreeDay = ComponentGo.Calendars.FreeDays.Selectable;
			this.ResSched.FreeHourColor = System.Drawing.Color.Khaki;
			this.ResSched.Location = new System.Drawing.Point(128, 0);
			this.ResSched.MaxDate = new System.DateTime(2000, 1, 2, 0, 0, 0, 0);
			this.ResSched.MinDate = new System.DateTime(2000, 1, 1, 0, 0, 0, 0);
			this.ResSched.Name = "ResSched";
			res1.BackColor = System.Drawing.Color.Transparent;
			this.ResSched.Resources.AddRange(new ComponentGo.Calendars.Resource[] {
																					  res1,
																					  res2,
																					  res3,
																					  res4});
			this.ResSched.ResourceWidth = 0;
			this.ResSched.ScrollBars = System.Windows.Forms.ScrollBars.None;
			this.ResSched.Size = new System.Drawing.Size(528, 125);
			this.ResSched.TabIndex = 0;
			this.ResSched.TodayMarkerVisible = false;
			this.ResSched.WorkHourBegin = System.TimeSpan.Parse("00:00:00");
			this.ResSched.WorkHourEnd = System.TimeSpan.Parse("12:00:00");
			this.ResSched.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ResSched_KeyDown);
			this.ResSched.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ResSched_MouseDown);
			this.ResSched.MouseUp += new System.Windows.Forms.MouseEventHandler(this.ResSched_MouseUp);
			this.ResSched.Default += new System.EventHandler(this.resourceScheduler_Default);
			this.ResSched.AppointmentChanged += new ComponentGo.Calendars.AppointmentEventHandler(this.resourceScheduler_AppointmentChanged);
			// 
			// OccupancyScheduler
			// 
			this.Controls.Add(this.ResSched);
			this.Controls.Add(this.groupGrid);
			this.Name = "OccupancyScheduler";
			this.Size = new System.Drawing.Size(656, 125);
			this.SizeChanged += new System.EventHandler(this.uc_SizeChanged);
			this.ResumeLayout(false);

		}
    
		/// <summary>
		/// setTitle and setSize fill the backing fields of Title and DefaultContainerSize.
		/// </summary>
		internal void setTitle(string s)
		{
			_title = s;
		}
		internal void setSize(Size s)
		{
			_defSize = s;
		}


		///////////////////////////////////////////// METODI INTERFACCIA USER
		protected internal virtual SchedEventCollection _simulateAddEvent(ExtendedAppointment ap)
		{
			// collezione eventi contigui
			SchedEvent NewEvent;
			// Builds a separate sorted, packed collection of all current appointments plus the
			// candidate, without touching ResSched, so _exceedLimits can test the result before
			// anything is added. Each event's group comes from its row's checked days, and its id
			// is the row number plus one.
			SchedEventCollection EvCol = new SchedEventCollection(new TimeSpan(0));
			// gli eventi esistenti
			foreach(ExtendedAppointment evt in Current.Appointments)
			{
				NewEvent = new SchedEvent(evt.DateBegin, evt.DateEnd,evt.Status, CurrentGroupGrid.IndexOfCheckedOnRow(evt.ResourceIndex), evt.ResourceIndex+1);
				EvCol.Add(NewEvent);
			}
			// nuovo evento
			NewEvent = new SchedEvent(ap.DateBegin, ap.DateEnd, ap.Status, CurrentGroupGrid.IndexOfCheckedOnRow(ap.ResourceIndex), ap.ResourceIndex+1);
			EvCol.Add(NewEvent);
			
			EvCol.SortList();
			EvCol.Pack();
			return EvCol;
		}

		/// <summary>
		/// index selects the label, code and color of the new appointment from the parallel arrays.
		/// </summary>
		protected void AddEvent(int index)
		{
			Appointment ap = Current.Appointments.FirstSelected;
			// With a selected appointment, this opens fine tuning for it; ap is then non-null, so
			// no new appointment is added.
			_fineTuning(ap);
			// A new appointment needs no selection, at least one checked day on the selected row,
			// and a non-empty time range.
			if ((ap == null) && (CurrentGroupGrid.CountofCheckedOnRow(Current.SelectedResource)!=0)
				&& (Current.SelectedDateBegin<Current.SelectedDateEnd))
			{
				// evento
				ap = new ExtendedAppointment(Current.SelectedDateBegin, Current.SelectedDateEnd,0,Current.SelectedDateBegin); 
				ap.ResourceIndex=Current.SelectedResource;
				ap.BusyColor = Color.Navy;
				ap.BackColor = ResColor[index];
				ap.Text = ResStatus[index]; 
				((ExtendedAppointment)ap).Status = ResValue[index];

				// simula ed esegue controllo limiti
				SchedEventCollection EvCol = _simulateAddEvent((ExtendedAppointment)ap);
				// An empty message means the simulated schedule fits the limits, and only then is
				// the appointment committed and WeekEvents rebuilt.
				string msg = _exceedLimits((ExtendedAppointment)ap, EvCol);
				if (msg == "")
				{
					Current.Appointments.Add(ap); // evento
					ap.EnsureVisible();
					Rebuild_SchedEventCollection();
				}
				else
				{
					msg = "The number of events exceeds the limits." + "\n" + msg;
					MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
		}   
		
		/// <summary>
		/// Rows with no checked days are skipped, so their appointments never reach EveColl;
		/// WarnResError paints such rows red.
		/// </summary>
		protected internal virtual void Gen_EventCollfromAppColl( ResourceScheduler ResSched, SchedEventCollection EveColl)
		{
			//Preleva gli eventi dall'ultima rappresentazione effettuata su ResourceScheduler e li memorizza in EveColl
			SchedEvent NewEvent;
			//Preleviamo dal calendario (Current) gli eventi visualizzati tramite ResourceScheduler
			//e li salviamo in EveColl
			foreach(ExtendedAppointment eve in ResSched.Appointments)
			{
				if(CurrentGroupGrid.CountofCheckedOnRow(eve.ResourceIndex)>0)
				{
					NewEvent = new SchedEvent(eve.DateBegin, eve.DateEnd,eve.Status, CurrentGroupGrid.IndexOfCheckedOnRow(eve.ResourceIndex), eve.ResourceIndex+1);
					EveColl.Add(NewEvent);
				}
			}
			EveColl.SortList();
			// When Pack merges adjacent events it returns true, and the screen is redrawn from
			// WeekEvents; Rebuild_SchedEventCollection passes WeekEvents as EveColl, so the redraw
			// shows the merged result.
			if (EveColl.Pack())	RedrawAppointments(WeekEvents, ResSched, groupGrid);
		}
		
		/// <summary>
		/// Draws grouped events and checks the grid rows. In week view the first day id gives the
		/// row; otherwise each day group takes the next row in order.
		/// </summary>
		internal virtual void Gen_AppCollfromEventColl(SchedEventCollection EveColl, ResourceScheduler ResSched, GroupGrid GGrid, bool IsWeekView)
		{
			int i =0;
			int CurrentResource =0;
			ArrayList[] GroupedEv = GroupSchedEvent(EveColl);//raggruppa gli eventi per gruppo di giorni

			GGrid.Clear();//Puliamo il groupGrid associato al ResourceScheduler

			if (IsWeekView) GGrid.CheckDiag();//Se il ResourceScheduler Ŕ di tipo WeekOccupancy, allora inseriamo le caselle sulla diagonale del GroupGrid

			for (i=0; (i<8)&&(GroupedEv[i]!=null); i++)//Per ogni gruppo presente all'interno dell'array GroupedEv
			{
				foreach(SchedEvent eve in GroupedEv[i])
				{
					ExtendedAppointment NewEvent = new ExtendedAppointment(eve.dateBegin, eve.dateEnd,eve.Value, ResSched.MinDate);

					if (IsWeekView) NewEvent.ResourceIndex = (int)eve.IdArray[0];
					else NewEvent.ResourceIndex = CurrentResource;

					NewEvent.BusyColor = Color.Navy;
					int ind = 0;
					NewEvent.Status = eve.Value;
					// Finds the position of the status code in ResValue; ind equals
					// ResValue.Length when the code is absent.
					foreach ( int val in ResValue)
					{
						if (ResValue[ind] == eve.Value)	break;
						ind ++;
					}

					// Known statuses are drawn and mark their days on row i. Unknown codes are not
					// drawn, but a status-1 one-second midnight marker still checks its days so
					// that the group keeps its row.
					if (ind < ResStatus.Length)
					{
						NewEvent.BackColor = ResColor[ind];
						NewEvent.Text = ResStatus[ind];
						ResSched.Appointments.Add(NewEvent); //Settiamo l'evento nel ResourceScheduler
						NewEvent.EnsureVisible();
						GGrid.SetCheckedOnRow(i, eve.IdArray);//Mappiamo la presenza degli articoli all'interno del relativo evento sul GroupGrid
					}
					else
					{
						if (eve.Value == 1)
						{
							if (eve.dateEnd.Second == 1)
							{
								GGrid.SetCheckedOnRow(i, eve.IdArray);//Mappiamo la presenza degli articoli all'interno del relativo evento sul GroupGrid
							}
						}
					}
				}
				CurrentResource++;//Incrementiamo il contatore CurrentResource che ci permette di valorizzare la relativa proprietà dell'evento
			}
		}            

		// rappresenta EveColl su ResSched tramite AE = Resources su Y e DAY su X
		internal virtual void RedrawAppointments(SchedEventCollection EveColl, ResourceScheduler ResSched, GroupGrid GGrid)
		{
			// pulisce calendario
			ResSched.Appointments.Clear();
			// crea nuovi appuntamenti su tutti 8 i resources
			int i =0;
			// Each appointment is placed on row Group - 1, not on the group's position in
			// GroupedEv.
			int CurrentResource =0;
			ArrayList[] GroupedEv = GroupSchedEvent(EveColl);
			for (i = 0; (i < 8) && (GroupedEv[i] != null); i ++)
			{
				foreach(SchedEvent eve in GroupedEv[i])
				{
					ExtendedAppointment NewEvent = new ExtendedAppointment(eve.dateBegin, eve.dateEnd, eve.Value, ResSched.MinDate);					
					NewEvent.ResourceIndex = eve.Group - 1;
					NewEvent.BusyColor = Color.Navy;
					int ind = 0;
					NewEvent.Status = eve.Value;
					// Looks up the status code in ResValue to pick the color and label.
					foreach ( int val in ResValue)
					{
						if (ResValue[ind] == eve.Value)	break;
						ind ++;
					}
					NewEvent.BackColor = ResColor[ind];
					NewEvent.Text = ResStatus[ind];
					ResSched.Appointments.Add(NewEvent);
					NewEvent.EnsureVisible();
				}
				CurrentResource++;
			}
		}
		
		/// <summary>
		/// Splits events into at most eight buckets of identical day lists, in order of first
		/// appearance. Each bucket is sorted by begin time, with a new event inserted before the
		/// first later one. Example: A (Mon+Tue 08:00), B (Sat 09:00), C (Mon+Tue 06:00) gives [C,
		/// A] and [B]. An event that matches none of eight full buckets is left out.
		/// </summary>
		public ArrayList[] GroupSchedEvent(SchedEventCollection EveColl)
		{
			//Crea un array con le collezioni di eventi per ognuno dei gruppi di giorni,
			//ordinate per ora di inizio.

			ArrayList[] GroupedEv= new ArrayList[8];
			int CurrGr =0;
			int j =0;
			bool flag=false;

			foreach (SchedEvent Currev in EveColl)
			{
				CurrGr =0;
				flag=false;
				do
				{
					if (GroupedEv[CurrGr] == null)	//Se il gruppo corrente non risulta ancora associato e valorizzato allora creiamo la collezione di eventi per esso e settiamola
					{
						GroupedEv[CurrGr] = new ArrayList();
						GroupedEv[CurrGr].Add(Currev);
						flag = true;
					}
					else if (Currev.hasSameIdArray((SchedEvent)GroupedEv[CurrGr][0]))
					{
						j=GroupedEv[CurrGr].Count;//Contiamo gli eventi presenti all'interno di quel gruppo
						
						for(int i =0;(i<j)&&(flag==false); i++)
						{
							if(((SchedEvent)GroupedEv[CurrGr][i]).dateBegin>Currev.dateBegin)
							{
								GroupedEv[CurrGr].Insert(i,Currev);
								flag=true;
							}
						}
						if(!flag) 
						{
							GroupedEv[CurrGr].Add(Currev);
							flag=true;
						}
					}
					CurrGr++; 
				}while ((CurrGr<8)&&(flag==false));
			}
			
			return GroupedEv;
		}

		/// <summary>
		/// Rows with no checked day are forced to look empty, then every row's error color is
		/// refreshed.
		/// </summary>
		private void OnGroupGrid_Change(object sender)
		{
			// aggiornamento bgcolor di ogni resource
			foreach (Resource ri in Current.Resources)
			{
				if (CurrentGroupGrid.CountofCheckedOnRow(Current.Resources.IndexOf(ri)) == 0)
				{
					ri.ForceEmpty = true;
				}
				else
				{
					ri.ForceEmpty = false;
				}
			}
			WarnResError();
		}
		
		////////// GESTIONE MENU E SELEZIONE - RIMOZIONE EVENTI
		protected void resourceScheduler_Default(object sender, EventArgs e)
		{
			// With nothing selected and more than one status, the status menu opens at the last
			// click if the row has checked days, otherwise a warning is shown. With one status,
			// the event is added directly. With a selection, AddEvent(0) opens fine tuning for it.
			Appointment ap = Current.Appointments.FirstSelected;
			if (ap == null)
			{
				if(StatusContextMenu.MenuItems[0].MenuItems.Count > 1)
				{
					if(CurrentGroupGrid.CountofCheckedOnRow(Current.SelectedResource) != 0)
					{
						StatusContextMenu.Show(this, clickPoint);
					}
					else
					{
						MessageBox.Show(this, "Select the days first.", "Schedulers", MessageBoxButtons.OK, MessageBoxIcon.Warning);
					}
				}
				else
				{
					AddEvent(0);
				}
			}
			else
			{
				AddEvent(0);
			}
		}

		/// <summary>
		/// Snaps both ends with WOCompiler.RoundTime. An end at 23:59, or at 00:00 after the begin,
		/// becomes 23:59:59 on the begin's day; Compile writes that value out as 24:00.
		/// </summary>
		private void resourceScheduler_AppointmentChanged(object sender, AppointmentEventArgs args)
		{
			//effetto magnetico per i quarti d'ora
			DateTime dtEnd = WOCompiler.RoundTime(args.Appointment.DateEnd);
			DateTime dtBegin = WOCompiler.RoundTime(args.Appointment.DateBegin);
			args.Appointment.DateEnd = dtEnd;
			args.Appointment.DateBegin = dtBegin;

			if ((dtEnd.Hour == 23 && dtEnd.Minute == 59) || (dtEnd.Hour == 0 && dtEnd.Minute == 0 && dtEnd > dtBegin))
				args.Appointment.DateEnd = new DateTime(dtEnd.Year, dtEnd.Month, dtBegin.Day, 23, 59, 59);
			Rebuild_SchedEventCollection();
			WarnResError();
		}

		/// <summary>
		/// Right-click on an appointment selects it and opens the event menu; on empty space it
		/// opens the status menu, or warns when the row has no checked days.
		/// </summary>
		private void ResSched_MouseUp(object sender, MouseEventArgs e)
		{
			Point hitPoint = new Point(e.X, e.Y);
			Appointment ap = Current.HitAppointmentTest(hitPoint);

			if(e.Button == MouseButtons.Right)
			{
				if(ap != null)
				{
					ap.Selected=true;
					EventContextMenu.Show(this,hitPoint);
				}
				else
				{
					if (StatusContextMenu.MenuItems[0].MenuItems.Count > 0)
					{
						if (CurrentGroupGrid.CountofCheckedOnRow(Current.SelectedResource)!=0)
						{
							StatusContextMenu.Show(this,clickPoint);
						}
						else
						{
							MessageBox.Show(this, "Select the days first.", "Schedulers", MessageBoxButtons.OK, MessageBoxIcon.Warning);
						}
					}
				}
			}
		}
		
		private void MenuItemRemove_Select(object sender, EventArgs e)
		{
			RemoveEvents();
		}

		/// <summary>
		/// Removes every selected appointment, then rebuilds WeekEvents so that it matches the
		/// screen.
		/// </summary>
		protected void RemoveEvents()
		{
			foreach (Appointment appt in Current.Appointments.Selected)
			{
				Current.Appointments.Remove(appt);
			}
			Rebuild_SchedEventCollection();
		}

		/// <summary>
		/// The clicked item's Index picks the code and color applied to every selected appointment.
		/// </summary>
		private void MenuItemStatus_Select(object sender, EventArgs e)
		{
			foreach (Appointment appt in Current.Appointments.Selected)
			{
				ExtendedAppointment ap = (ExtendedAppointment)appt;
				ap.Status = ResValue[((MenuItem)sender).Index];
				ap.BackColor = ResColor[((MenuItem)sender).Index];
				ap.Text = ((MenuItem)sender).Text;
			}
			Rebuild_SchedEventCollection();
		}

		private void MenuItemFineTuning_Select(object sender, EventArgs e)
		{
			Appointment ap = Current.Appointments.FirstSelected;
			_fineTuning(ap);
		}

		/// <summary>
		/// The clicked status item's Index is passed to AddEvent.
		/// </summary>
		private void MenuStatus_Select(object sender, EventArgs e)
		{
			AddEvent(((MenuItem)sender).Index);
		}
		
		////////// GESTIONE LIMITI VISIBILITA'
		protected virtual void uc_SizeChanged(object sender, EventArgs e)
		{
			// ResSched gets the space right of the grid, then RecalcCellWidth snaps the whole
			// control to a whole number of cells.
			int ResNewWidth = this.Width - GridWidth;
			int ResNewHeight = this.Height - 3;
			ComponentGo.Calendars.ResourceScheduler rs = ResSched;
			rs.Size = new Size(ResNewWidth, ResNewHeight);
			RecalcCellWidth();
		}

		/// <summary>
		/// OnOffScheduler keeps raw coordinates; otherwise the X value is shifted by the grid width
		/// to convert from ResSched coordinates to this control's coordinates.
		/// </summary>
		private void ResSched_MouseDown(object sender, MouseEventArgs e)
		{
			if (this is OnOffScheduler)
			{
				clickPoint = new Point(e.X, e.Y);
				return;
			}
			else
			{
				clickPoint = new Point(e.X + groupGrid.Size.Width, e.Y);
				return;
			}
		}

		/// <summary>
		/// WeekEvents must be cleared first, because Gen_EventCollfromAppColl only adds to it.
		/// </summary>
		private void Rebuild_SchedEventCollection()
		{
			WeekEvents.Clear();
			Gen_EventCollfromAppColl(ResSched, WeekEvents);
		}

		private void ShowErrorOnRes(int idx, bool isError)
		{
			if (isError)
				Current.Resources[idx].BackColor = Color.Red;
			else
				Current.Resources[idx].BackColor = Color.Transparent;
		}

		/// <summary>
		/// A row is shown red when it holds appointments but has no checked day, because those
		/// appointments are dropped from WeekEvents.
		/// </summary>
		private void WarnResError()
		{
			for(int idResource = 0; idResource < Current.Resources.Count; idResource++)
			{
				if ((CountEventOnRes(idResource)>0) && (CurrentGroupGrid.CountofCheckedOnRow(idResource) == 0))
				{
					// mostra errore
					ShowErrorOnRes(idResource, true);
				}
				else
				{
					// elimina errore
					ShowErrorOnRes(idResource, false);
				}
			}
		}

		private int CountEventOnRes(int idx)
		{
			int res = 0;
			foreach(ExtendedAppointment appt in Current.Appointments)
			{
				if (appt.ResourceIndex == idx)
					res++;
			}
			return res;
		}


		/// <summary>
		/// Turns one group's sorted events into device events. The first event starts at its begin
		/// time. A gap before an event adds a status-1 event at the previous end; a change of
		/// status or a gap adds the event itself; a closing Unoccupied event goes at the last end;
		/// and Invalid events pad the result to five. Example: 08:00-12:00 and 13:00-17:00, both
		/// with code 0, give 08:00/0, 12:00/1, 13:00/0, 17:00/Unoccupied and one pad.
		/// </summary>
		private IValue[][] Compile(ArrayList CurrGroupElem, int GroupIndex)
		{			
			// Sized to 25 slots; reads DefSchedVal.Type, so DefaultValue must already be set.
			IValue[][] outSchedElem = new IValue[25][];
			int k = 0;
			int h, m;

			IStructType ss;
			ss =(IStructType)DefSchedVal.Type;
			for(int j=0;j<CurrGroupElem.Count;j++)
			{
				if (j == 0) // primo evento
				{
					h							= ((SchedEvent)CurrGroupElem[j]).dateBegin.Hour;
					m							= ((SchedEvent)CurrGroupElem[j]).dateBegin.Minute;
					outSchedElem[k]				= new IValue[5];
					outSchedElem[k][0]			= ((IStructType)ss.Fields[j]).Fields[0].CreateValue(GroupIndex);
					outSchedElem[k][1]			= ((IStructType)ss.Fields[j]).Fields[1].CreateValue(h);
					outSchedElem[k][2]			= ((IStructType)ss.Fields[j]).Fields[2].CreateValue(m);
					outSchedElem[k][3]			= ((IStructType)ss.Fields[j]).Fields[3].CreateValue(((SchedEvent)CurrGroupElem[j]).Value);
					outSchedElem[k][4]			= ((IStructType)ss.Fields[j]).Fields[4].CreateValue(WOCompiler.CalcDayMask(((SchedEvent)CurrGroupElem[j]).IdArray));
					k++;
				}
				else // eventi da 1
				{
					// eventi adiacenti - aggiunge comunque evento intermedio
					if (
						(((SchedEvent)CurrGroupElem[j]).dateBegin.Hour != ((SchedEvent)CurrGroupElem[j-1]).dateEnd.Hour)
						|| (((SchedEvent)CurrGroupElem[j]).dateBegin.Minute != ((SchedEvent)CurrGroupElem[j-1]).dateEnd.Minute)
						)
					{
						// evento intermedio
						outSchedElem[k] = new IValue[5];
						// verifica a mezzanotte
						int hh = ((SchedEvent)CurrGroupElem[j-1]).dateEnd.Hour;
						int mm = ((SchedEvent)CurrGroupElem[j-1]).dateEnd.Minute;
						// An end of 23:59:59 stands for the end of the day and is written as
						// 24:00.
						if (((SchedEvent)CurrGroupElem[j-1]).dateEnd.Hour == 23 && ((SchedEvent)CurrGroupElem[j-1]).dateEnd.Second ==59)
						{
							mm = 00;
							hh = 24;
						}
						outSchedElem[k][0]			= ((IStructType)ss.Fields[k]).Fields[0].CreateValue(GroupIndex);
						outSchedElem[k][1]			= ((IStructType)ss.Fields[k]).Fields[1].CreateValue(hh);
						outSchedElem[k][2]			= ((IStructType)ss.Fields[k]).Fields[2].CreateValue(mm);
						outSchedElem[k][3]			= ((IStructType)ss.Fields[k]).Fields[3].CreateValue(1); // Emergency Override
						outSchedElem[k][4]			= ((IStructType)ss.Fields[k]).Fields[4].CreateValue(WOCompiler.CalcDayMask(((SchedEvent)CurrGroupElem[0]).IdArray));
						k++;
					}

					// evento vero e proprio
					if (((SchedEvent)CurrGroupElem[j]).Value != ((SchedEvent)CurrGroupElem[j-1]).Value)
					{
						outSchedElem[k] = new IValue[5];
						outSchedElem[k][0]			= ((IStructType)ss.Fields[j]).Fields[0].CreateValue(GroupIndex);
						outSchedElem[k][1]			= ((IStructType)ss.Fields[j]).Fields[1].CreateValue(((SchedEvent)CurrGroupElem[j]).dateBegin.Hour);
						outSchedElem[k][2]			= ((IStructType)ss.Fields[j]).Fields[2].CreateValue(((SchedEvent)CurrGroupElem[j]).dateBegin.Minute);
						outSchedElem[k][3]			= ((IStructType)ss.Fields[j]).Fields[3].CreateValue(((SchedEvent)CurrGroupElem[j]).Value);
						outSchedElem[k][4]			= ((IStructType)ss.Fields[j]).Fields[4].CreateValue(WOCompiler.CalcDayMask(((SchedEvent)CurrGroupElem[j]).IdArray));
						k++;
					}
					else if (   
						(((SchedEvent)CurrGroupElem[j]).dateBegin.Hour != ((SchedEvent)CurrGroupElem[j-1]).dateEnd.Hour)
						|| (((SchedEvent)CurrGroupElem[j]).dateBegin.Minute != ((SchedEvent)CurrGroupElem[j-1]).dateEnd.Minute)
						)
					{
						outSchedElem[k] = new IValue[5];
						outSchedElem[k][0]			= ((IStructType)ss.Fields[j]).Fields[0].CreateValue(GroupIndex);
						outSchedElem[k][1]			= ((IStructType)ss.Fields[j]).Fields[1].CreateValue(((SchedEvent)CurrGroupElem[j]).dateBegin.Hour);
						outSchedElem[k][2]			= ((IStructType)ss.Fields[j]).Fields[2].CreateValue(((SchedEvent)CurrGroupElem[j]).dateBegin.Minute);
						outSchedElem[k][3]			= ((IStructType)ss.Fields[j]).Fields[3].CreateValue(((SchedEvent)CurrGroupElem[j]).Value);
						outSchedElem[k][4]			= ((IStructType)ss.Fields[j]).Fields[4].CreateValue(WOCompiler.CalcDayMask(((SchedEvent)CurrGroupElem[j]).IdArray));
						k++;
					}
				}
			}
			// ultimo evento fine giorno
			outSchedElem[k] = new IValue[5];
			int hf = ((SchedEvent)CurrGroupElem[CurrGroupElem.Count - 1]).dateEnd.Hour;
			int mf = ((SchedEvent)CurrGroupElem[CurrGroupElem.Count - 1]).dateEnd.Minute;
			int sec = ((SchedEvent)CurrGroupElem[CurrGroupElem.Count - 1]).dateEnd.Second;
			if (hf == 23 && sec == 59)
			{
				mf = 00;
				hf = 24;
			}
			// A one-second end marks the status-1 midnight placeholder, so no closing event is
			// written for it.
			if (sec != 1)  // non Ŕ un marker inserito a mezzanotte per evitare eventi da mezzanotte mal formattati
			{
				outSchedElem[k][0] = ((IStructType)ss.Fields[k]).Fields[0].CreateValue(GroupIndex);
				outSchedElem[k][1] = ((IStructType)ss.Fields[k]).Fields[1].CreateValue(hf);
				outSchedElem[k][2] = ((IStructType)ss.Fields[k]).Fields[2].CreateValue(mf);
				outSchedElem[k][3] = ((IStructType)ss.Fields[k]).Fields[3].CreateValue(OccupancyValues.Unoccupied);
				outSchedElem[k][4] = ((IStructType)ss.Fields[k]).Fields[4].CreateValue(WOCompiler.CalcDayMask(((SchedEvent)CurrGroupElem[0]).IdArray));
				k++;
			}
						
			// completa vettore con eventi nulli
			if (k < 5)
			{
				for(; k<(5); k++)
				{
					outSchedElem[k]				= new IValue[5];
					outSchedElem[k][0]			= ((IStructType)ss.Fields[k]).Fields[0].CreateValue(GroupIndex);
					outSchedElem[k][1]			= ((IStructType)ss.Fields[k]).Fields[1].CreateValue(0);
					outSchedElem[k][2]			= ((IStructType)ss.Fields[k]).Fields[2].CreateValue(0);
					outSchedElem[k][3]			= ((IStructType)ss.Fields[k]).Fields[3].CreateValue(OccupancyValues.Invalid);
					outSchedElem[k][4]			= ((IStructType)ss.Fields[k]).Fields[4].CreateValue(0);
					
				}
			}
			
			return outSchedElem;
		}
		
		/// <summary>
		/// Turns one group's sorted entries into SchedEvents. Each entry opens a segment that the
		/// next entry closes, using the entry's status and day mask. Example: 08:00/0 then 18:00/1
		/// gives one segment 08:00-18:00 with status 0 and nothing after 18:00.
		/// </summary>
		private SchedEventCollection DeCompile(ArrayList GroupElem, int groupID, ref int PreviousStatus)
		{
			//Trasforma un IValue Array che contiene i dati letti dalle NV dell'I/O Modificatore in una SchedEventCollection
			int currStatus = -1;
			foreach(int[] o in GroupElem)
			{
				// Any later entry's index-3 field that differs from the first entry's value is
				// replaced by it, unless the first value is 0.
				if(currStatus != -1 && currStatus!=o[3] && currStatus != 0)
					o[3] = currStatus;
				else if (currStatus == -1)
					currStatus = o[3];
			}
			int[] newEvent = new int[5];
			SchedEventCollection tempWeekEvents = new SchedEventCollection();
			DateTime currentDate = new DateTime();
			DateTime ld; // last date
			ArrayList DayMask = new ArrayList();
			int previousStatus = 255;
			SchedEvent se;
			for (int i = 0; i < GroupElem.Count; i ++)
			{
				if(i == 0)
				{
					newEvent = (int[])GroupElem[0];
					previousStatus = newEvent[2];
					DayMask = WOCompiler.DeCalcDayMask(newEvent[3]);
					currentDate = WOCompiler.GetTime(ResSched.FirstDateTime.Year, ResSched.FirstDateTime.Month, ResSched.FirstDateTime.Day, newEvent[0], newEvent[1]);

					// se Ŕ presente una config. precedente al primo evento (ore 00:00) aggiunge il pezzo mancante
					if (PreviousStatus != 255 && groupID > 0)
					{
						ld = currentDate;
						currentDate = WOCompiler.GetTime(ResSched.FirstDateTime.Year, ResSched.FirstDateTime.Month, ResSched.FirstDateTime.Day, 0, 0);
						se = new SchedEvent(currentDate, ld, PreviousStatus, DayMask, groupID);
						tempWeekEvents.Add(se);
						currentDate = ld;
					}
				}
				else
				{
					newEvent		= (int[])GroupElem[i];
					ld				= WOCompiler.GetTime(ResSched.FirstDateTime.Year, ResSched.FirstDateTime.Month, ResSched.FirstDateTime.Day, newEvent[0], newEvent[1]);
					se = new SchedEvent(currentDate, ld, previousStatus, DayMask, groupID);
					tempWeekEvents.Add(se);
					previousStatus	= newEvent[2];
					DayMask			= WOCompiler.DeCalcDayMask(newEvent[3]);
					currentDate = WOCompiler.GetTime(ResSched.FirstDateTime.Year, ResSched.FirstDateTime.Month, ResSched.FirstDateTime.Day, newEvent[0], newEvent[1]);
				}
			}

			// Resets the carry, then sets it again only when this group ends in a status that runs
			// on to midnight.
			PreviousStatus = 255;
			if (previousStatus != 255 && previousStatus != 1)
			{
				// A final status other than 255 or 1 runs to 24:00 and is carried into the next
				// group.
				ld = WOCompiler.GetTime(ResSched.FirstDateTime.Year, ResSched.FirstDateTime.Month, ResSched.FirstDateTime.Day, 24, 00);
				se = new SchedEvent(currentDate, ld, previousStatus, DayMask, groupID);
				tempWeekEvents.Add(se);
				PreviousStatus = previousStatus;
			}
			else if (previousStatus == 1 && currentDate.Hour == 0 && currentDate.Minute == 0)
			{
				// A final status 1 at 00:00 becomes a one-second marker segment, which the loader
				// and Compile recognise by its one-second end.
				ld = new DateTime(ResSched.FirstDateTime.Year, ResSched.FirstDateTime.Month, ResSched.FirstDateTime.Day, 0, 0, 1);
				se = new SchedEvent(currentDate, ld, previousStatus, DayMask, groupID);
				tempWeekEvents.Add(se);
				PreviousStatus = previousStatus;
			}

			return tempWeekEvents;
		}

		// aggiunge gli eventi nulli nelle posizioni vuote del vettore degli eventi
		private void Complete(IValue[][] newSchedElem)
		{
			// Replaces null fields with empty values: group i / 5, time 00:00, status 255, mask 0.
			// Every slot array must already exist, which both _loadSchedulerEvents overloads
			// ensure.
			IStructType ss = (IStructType)DefSchedVal.Type;
			for(int i=0; i<newSchedElem.GetLength(0); i++)
			{
				if (newSchedElem[i][0] == null) newSchedElem[i][0] = ((IStructType)ss.Fields[i]).Fields[0].CreateValue(i / 5);
				if (newSchedElem[i][1] == null) newSchedElem[i][1] = ((IStructType)ss.Fields[i]).Fields[1].CreateValue(0);
				if (newSchedElem[i][2] == null) newSchedElem[i][2] = ((IStructType)ss.Fields[i]).Fields[2].CreateValue(0);
				if (newSchedElem[i][3] == null) newSchedElem[i][3] = ((IStructType)ss.Fields[i]).Fields[3].CreateValue(255);
				if (newSchedElem[i][4] == null) newSchedElem[i][4] = ((IStructType)ss.Fields[i]).Fields[4].CreateValue(0);
			}
		}

		/// <summary>
		/// Builds 25 empty events in five blocks of five, with group i / 5 (slots 0-4 are group 0,
		/// and so on).
		/// </summary>
		private IValue[][] Compile()
		{
			IValue[][] newSchedElem = new IValue[25][];
			IStructType ss = (IStructType)DefSchedVal.Type;
			for(int i=0; i<25; i++)
			{
				newSchedElem[i] = new IValue[5];
				newSchedElem[i][0] = ((IStructType)ss.Fields[i]).Fields[0].CreateValue(i / 5);
				newSchedElem[i][1] = ((IStructType)ss.Fields[i]).Fields[1].CreateValue(0);
				newSchedElem[i][2] = ((IStructType)ss.Fields[i]).Fields[2].CreateValue(0);
				newSchedElem[i][3] = ((IStructType)ss.Fields[i]).Fields[3].CreateValue(255);
				newSchedElem[i][4] = ((IStructType)ss.Fields[i]).Fields[4].CreateValue(0);
			}
			return newSchedElem;
		}
		/// <summary>
		/// An event counts as empty when its hour field is missing, its status is 255, or its day
		/// mask is 0.
		/// </summary>
		private bool IsEventNull(IValue Event)
		{
			bool isNullEvent = false;
			if ((INumericValue)(((IStructValue)Event).Fields[1]) == null)
			{
				isNullEvent = true;
			}
			else
			{
				INumericValue h = (INumericValue)(((IStructValue)Event).Fields[1]);
				INumericValue m = (INumericValue)(((IStructValue)Event).Fields[2]);
				IEnumValue status = (IEnumValue)(((IStructValue)Event).Fields[3]);
				IEnumValue days = (IEnumValue)(((IStructValue)Event).Fields[4]);
				if (status.ToNumeric() == 255 || days.ToNumeric() == 0)
				{
					isNullEvent = true;
				}
			}
			return isNullEvent;
		}

		private int CountNotNullEvent(IValue SchedulerValue)
		{
			int notNullEventCount = 0;
			foreach(IValue Event in ((IStructValue)SchedulerValue).Fields)
			{
				if (! IsEventNull(Event)) notNullEventCount++;
			}
			return notNullEventCount;
		}

		/// <summary>
		/// Group i fills slots 5i to 5i + counter[i] - 1, and the index then jumps to the next
		/// block. Example: counters 3 and 2 use slots 0-2 and 5-6. Any counter above five would
		/// overrun into the next block.
		/// </summary>
		private IValue[][] _loadSchedulerEvents(ExportInfo ei)
		{
			IValue[][] eventMask = new IValue[25][];
			for(int i=0; i<25; i++) eventMask[i] = new IValue[5];
			
			int idx = 0;
			for(int i=0; i<5; i++)
			{
				for(int c=0; c<ei.counter[i]; c++)
				{
					eventMask[idx++] = ei.eventArray[i][c];
				}
				// salta alle posizioni del gruppo successivo
				idx += 5 - ei.counter[i];
			}

			return eventMask;
		}

		/// <summary>
		/// Copies events into the block starting at group * 5, stopping at the first null; a null
		/// target is first allocated with one empty slot per field of DefSchedVal.
		/// </summary>
		private IValue[][] _loadSchedulerEvents(IValue[][] newSchedElem, IValue[][] events, int group)
		{
			if (newSchedElem == null)
			{
				newSchedElem = new IValue[DefSchedVal.Fields.Count][];
				for(int i=0; i<DefSchedVal.Fields.Count; i++) newSchedElem[i] = new IValue[5];
			}
			int startIndex = group * 5;
			foreach(IValue[] evt in events)
			{
				if (evt == null)
					break;
				newSchedElem[startIndex] = evt;
				startIndex++;
			}
			return newSchedElem;
		}

		/// <summary>
		/// Returns the events whose day mask equals GroupID, sorted by begin time; equal begins
		/// keep their input order.
		/// </summary>
		private ArrayList _getGroupEvents(int GroupID, SchedEventCollection events)
		{
			ArrayList iEvents = new ArrayList();

			bool flag = false;
			int res;
			foreach (SchedEvent se in events)
			{
				res = WOCompiler.CalcDayMask(se.IdArray);
				if (res == GroupID)
				{
					// ordina
					flag = false;
					for (int i = 0; i < iEvents.Count; i++)
					{
						if (se.dateBegin < ((SchedEvent)iEvents[i]).dateBegin)
						{
							iEvents.Insert(i, se);
							flag = true;
							break;
						}
					}
					if (! flag)
						iEvents.Add(se);
				}
			}
			return iEvents;
		}

		/// <summary>
		/// Returns the first day mask in event order that is not yet in LoadedGroupID and records
		/// it, or -1 when all masks are loaded; repeated calls list each distinct mask once.
		/// </summary>
		private int _getGroupToLoad(ArrayList LoadedGroupID, SchedEventCollection events)
		{
			int currGroupIndex = -1;	
			int GroupID;
			foreach (SchedEvent Event in events)
			{
				GroupID = WOCompiler.CalcDayMask(Event.IdArray);
				if (! LoadedGroupID.Contains(GroupID))
				{
					currGroupIndex = GroupID;
					LoadedGroupID.Add(currGroupIndex);
					break;
				}
				currGroupIndex = -1;		
			}
			return currGroupIndex;
		}
		
		/// <summary>
		/// Counts events per group field and reports true as soon as any group reaches six; it
		/// stops at the first null slot, and group values must be 0..4.
		/// </summary>
		private bool checkTheLimits(IValue[][] TempSchedElem)
		{
			int[] counter = new int[5];
			bool outOfLimit = false;

			foreach (IValue[] evt in TempSchedElem)
			{
				if (evt == null)
					break;

				int group = (int)((INumericValue)evt[0]).ToNumeric();
				counter[group]++;
				if(counter[group] > 5)
				{
					outOfLimit = true;
					break;
				}
			}
			return outOfLimit;
		}

		protected virtual void RecalcCellWidth()
		{
			Size sz = this.ClientSize;
			// Both operands are ints, so the division truncates before Math.Round. Example: width
			// 656, GridWidth 128, 48 cells gives 528 / 48 = 11.
			double c = (sz.Width - GridWidth - ResSched.ResourceWidth) / TimeCellNumber;
			int NewCellWidth = (int)Math.Round(c, 0);
			if (NewCellWidth < 5) NewCellWidth = 5;

			// Example: UCHeight 147 with 5 lines gives 97 / 5 = 19.4, so rows are 19 high and the
			// height becomes 145.
			double RowHeight = (UCHeight-50) / (double)Lines;
			int NewRowHeight = (int)Math.Round(RowHeight, 0);

			int NewWidth = NewCellWidth * TimeCellNumber  + GridWidth + ResSched.ResourceWidth;
			int NewHeight = NewRowHeight*Lines + 50;

			ResSched.CellWidth = NewCellWidth;
			ResSched.RowHeight = NewRowHeight;
			// Set through base.Size, so the hiding Size setter is bypassed and the control shrinks
			// or grows to exactly fit whole cells and rows.
			base.Size = new Size(NewWidth, NewHeight);
		}

		/// <summary>
		/// Opens a modal editor for the appointment near the last click, converting to coordinates
		/// relative to Parent; Parent must be set. WeekEvents is rebuilt afterwards to pick up the
		/// edits.
		/// </summary>
		private void _fineTuning(Appointment ap)
		{
			if (ap != null)
			{
				Form fineTuning = new EventFineTuning(ap);

				//Ensure the fine tuning dialog box appeared in the right position
				int locX = clickPoint.X + this.Location.X + this.Parent.Location.X;
				int locY = clickPoint.Y + this.Location.Y + this.Parent.Location.Y;
				fineTuning.Location = new Point(locX, locY);

				fineTuning.ShowDialog();

				Rebuild_SchedEventCollection();
			}
		}

		///////////////////////////////////////////// METODI INTERFACCIA ENGINEERING
		private ExportInfo _calculateExportInfo(SchedEventCollection EvCol)
		{
			// Room for five groups. Day masks become groups 0, 1, 2 and so on in the order they
			// are first found, and each group is compiled with Compile.
			ExportInfo eventInfo = new ExportInfo(5);
			int currGroupIndex = -1;	
			ArrayList LoadedGroupID = new ArrayList();
			int group = 0;
			do
			{
				currGroupIndex = _getGroupToLoad(LoadedGroupID, EvCol);
				if (currGroupIndex != -1)
				{
					ArrayList CurrGroupElem = _getGroupEvents(currGroupIndex, EvCol);

					// conversione da collection a array
					IValue[][] OldSE = Compile(CurrGroupElem, group);
					int count = 0;
					foreach(IValue[] ev in OldSE)
					{
						// Counts slots whose status is not 255; only the first count slots of
						// OldSE are copied, so the counted events are expected at the front.
						if (ev != null && ((INameValueCouple<int, string>)((IEnumValue)ev[3]).ToState()).Value != 255)
							count++;
					}

					eventInfo.counter[group] = count;
					// Capacity is seven, or count + 1, so that AddAnEventAt00 always has a free
					// slot.
					eventInfo.eventArray[group] = new IValue[count>=7 ? count+1 : 7][];
					for(int i = 0; i < count; i++)
						eventInfo.eventArray[group][i] = new IValue[5];
					for (int i = 0; i < count; i++)
						eventInfo.eventArray[group][i] = OldSE[i];
					group ++;
				}
			}while (currGroupIndex != -1);

			// post import
			#region Post Import Section
			
			for(int i=0; i<eventInfo.GetDefinedGroupNumber(); i++)
			{
				// The index values are -1 when no event of group i ends, or starts, at midnight.
				int endGr = groupGrid.GetEventEndingAtMidnight(i, WeekEvents);
				int begGr = groupGrid.GetEventStartingAtMidnight(i, WeekEvents);
				bool contGr = groupGrid.HasContiguousDays(i);
				bool hol = groupGrid.ContainsHoliday(i);
				bool sun = groupGrid.ContainsSunday(i);
				bool mon = groupGrid.ContainsMonday(i);
				// A 00:00 head event is needed when a group with contiguous days has an event
				// ending at midnight but none starting at midnight, or when the group includes the
				// holiday column and nothing starts at midnight.
				if (((endGr >= 0) && (begGr == -1) && contGr) 
					|| (hol && begGr == -1)	)
				{
					// il gruppo esiste ma non c'Ŕ alcun evento a partire dalle 00:00 ==>
					// vai a cercare quello che finisce a mezzanotte o ai festivi e aggiungi un evento a 00:00 in testa
					//
					// la stessa cosa se Ŕ attivo Holiday
					eventInfo.AddAnEventAt00(i);
				}
				// A group containing Sunday also gives Monday's group a 00:00 head event when that
				// group has nothing starting at midnight.
				if (sun)
				{
					// gruppo sabato = gruppo domenica - agisce su di esso
					// se esiste un altro evento che inizia alle 00:00 del lunedý
					int mongr = groupGrid.SearchForMonday();
					if (mongr >= 0) // esiste un lunedý
					{
						int evt = groupGrid.GetEventStartingAtMidnight(mongr, WeekEvents);
						if (evt == -1) // non esiste alcun evento alle 00:00, 
						{
							eventInfo.AddAnEventAt00(mongr);
						}
					}
				}
				// Groups are filled in order, so the first empty group ends post-processing.
				if (eventInfo.counter[i] == 0)
					break;
				// endTime is the hour of the last event. startTime adds the hour and the minute of
				// the first event, so it is zero only for 00:00.
				int endTime = int.Parse(eventInfo.eventArray[i][eventInfo.counter[i] - 1][1].ToString());
				int startTime = int.Parse(eventInfo.eventArray[i][0][1].ToString()) + int.Parse(eventInfo.eventArray[i][0][2].ToString());
				// A closing event at 24 is removed. If another event remains, the next non-empty
				// group is checked: if that group starts at 00:00, a head event is added here when
				// today does not start at midnight, and the next group's head is dropped when it
				// repeats today's last status at the same time as its second event; otherwise the
				// next group gets a 00:00 head event.
				if (endTime == 24) 
				{
					// all'ultimo evento c'Ŕ sempre ora 24 ==> 0
					string status;
					int j;
					int count = eventInfo.counter[i] - 2;//count is the index of the last event before the closing one at midnight.
					eventInfo.counter[i]--;//the closing event at midnight is removed.
					eventInfo.eventArray[i][eventInfo.counter[i]] = null;

					// status del dayClass successivo, se esiste
					if (count >= 0)
					{
						status = eventInfo.eventArray[i][count][3].ToString();
						for(j=i+1; j<5; j++)
						{
							if (eventInfo.counter[j] > 0)
								break;
						}
						if (j < 5)
						{
							int nextStartTime = int.Parse(eventInfo.eventArray[j][0][1].ToString()) + int.Parse(eventInfo.eventArray[j][0][2].ToString());
							IEnumValue nextStatus = (IEnumValue)eventInfo.eventArray[j][0][3];
							if (nextStartTime == 0)
							{
								if (startTime != 0)	// qui Ŕ sempre un evento di 1 min e OCC. Se nell'evento di oggi Ŕ rimasto uno spazio prima delle 00:00 ==> inserisci un evento da 1 min a OCC al giorno corrente
									eventInfo.AddAnEventAt00(i);
								if (nextStatus.ToString() == status &&
									((INumericValue)eventInfo.eventArray[j][0][1]).ToNumeric()+((INumericValue)eventInfo.eventArray[j][0][2]).ToNumeric() ==
									((INumericValue)eventInfo.eventArray[j][1][1]).ToNumeric()+((INumericValue)eventInfo.eventArray[j][1][2]).ToNumeric())
									// se il 1► evento a 00:00 dell'array successivo ha stato uguale allo status antecedente la mezzanotte,
									// aggiorna il 1► evento (lo elimina)
									// situazione: invio - forzo a mano - invio di nuovo
								{
									eventInfo.RemoveFirstEvent(j);
								}
							}
							else
							{
								// va aggiunto evento alle 00:00 con stato precedente per ogni caso
								eventInfo.AddAnEventAt00(j);
							}
						}
					}
				}
			}
			// Flags groups over five events, which GetErrMsg reports and NewValue rejects.
			for(int i=0; i<5; i++)
			{
				if (eventInfo.counter[i] > 5)
					eventInfo.suspect[i] = true;
			}
			#endregion
			return eventInfo;
		}

		/// <summary>
		/// Returns a message if any group exceeds five events or the total exceeds 25, and an empty
		/// string when both limits hold. Each failing check replaces the message, so only the last
		/// one found is reported.
		/// </summary>
		protected virtual string _exceedLimits(ExtendedAppointment ap, SchedEventCollection EvCol)
		{
			ExportInfo ei = _calculateExportInfo(EvCol);

			string msg = "";
			int MAX_EVENTS_X_GROUP = 5;
			int totEvents = 0;
			for(int i=0; i<ei.counter.Length; i++)
			{
				int currCount = ei.counter[i];
				if (currCount > MAX_EVENTS_X_GROUP)
				{
					msg = "- the group has " + currCount + " events;\n";
				}
				totEvents += currCount;
			}
			if (totEvents > 25)
				msg = "- the events are " + totEvents + "\n";
			return msg;
		}

		private void ResSched_KeyDown(object sender, KeyEventArgs e)
		{
			// Delete removes every selected appointment, just like the menu's "Remove Event" item.
			if (e.KeyCode == Keys.Delete)
			{
				RemoveEvents();
			}
		}
	}
}
