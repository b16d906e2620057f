/*
 * Edits a fixed-size list of yearly exception-day ranges (start month and day, end month and day,
 * status code) and shows them as coloured all-day appointments on a ComponentGo monthly calendar
 * that covers a rolling twelve-month window starting at the current month. Setting DefaultValue
 * unpacks the struct value into SchedEvent objects in WeekEvents, then rebuilds the calendar
 * appointments from them. Context menus, keys and drags change the appointments directly, and each
 * change rebuilds WeekEvents from the calendar. Reading NewValue packs the events back into a
 * value of DefSchedVal's type. ResStatus, ResValue and ResColor are parallel arrays read by the
 * same status position, and DefaultValue has to be set before any edit or NewValue because both
 * read DefSchedVal.
 */
using ComponentGo.Calendars;
using JALBERIO.Common.Types;
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.Schedulers
{
    /// <summary>
    /// A range placed in a month up to the current one also gets a twin one year away, so it shows
    /// in both years the window can display for that month.
    /// </summary>
    public class ExceptionDaysScheduler : UserControl, IScheduler
    {
        /// <summary>
        /// The calendar's appointments are the live editing state; WeekEvents is regenerated from
        /// them after each edit.
        /// </summary>
        private ComponentGo.Calendars.MonthlyCalendar MonthlyCalendar;
        private ContextMenu EventContextMenu;
        /// <summary>
        /// Read by status position, like ResStatus and ResValue; the constructor supplies three
        /// colours for two statuses.
        /// </summary>
        private Color[] ResColor;
        private ComboBox MonthComboBox;
        private Button button_next;
        private Button button_prev;
        /// <summary>
        /// Shown over empty days; its items create a new event over the current selection.
        /// </summary>
        private ContextMenu StatusContextMenu;
        private Label lblAnno;
        /// <summary>
        /// Copy of an appointment taken before it is dragged, so MonthlyCalendar_AppointmentChanged
        /// can find the twin by the pre-move dates.
        /// </summary>
        private Appointment _selectedApp;
        private string _title;
        private Size _defSize;
        /// <summary>
        /// Last mouse-down position inside the calendar; StatusContextMenu opens there.
        /// </summary>
        private Point clickPoint;
        /// <summary>
        /// ResStatus[i] is the label and ResValue[i] the stored status code for the same status.
        /// </summary>
        private string[] ResStatus;
        private int[] ResValue;
        /// <summary>
        /// Its Fields count is the most events the value can hold, and its type builds the value
        /// NewValue returns.
        /// </summary>
        private IStructValue DefSchedVal;
        /// <summary>
        /// Event list in SchedEvent form, built with a one-day time span.
        /// </summary>
        internal SchedEventCollection WeekEvents;
        private Container components = null;
        /// <summary>
        /// Lets MonthlyCalendar_SelectionChanged capture _selectedApp only once after each move.
        /// </summary>
        private bool appMoved = true;

        /// <summary>
        /// Rebuilds both menus with one item per label, in label order, so an item's Index equals
        /// its status position. The two click handlers rely on this to index ResValue and ResColor.
        /// </summary>
        private void ContextMenu_Init()
        {
            EventContextMenu.MenuItems.Clear();
            StatusContextMenu.MenuItems.Clear();
            MenuItem[] menuItemArray1 = new MenuItem[ResStatus.Length];
            MenuItem[] menuItemArray2 = new MenuItem[ResStatus.Length];
            for (int index = 0; index < ResStatus.Length; ++index)
            {
                menuItemArray1[index] = new MenuItem(ResStatus[index]);
                menuItemArray2[index] = new MenuItem(ResStatus[index]);
                menuItemArray1[index].Click += new EventHandler(MenuItemStatus_Select);
                menuItemArray2[index].Click += new EventHandler(MenuStatus_Select);
            }
            StatusContextMenu.MenuItems.Add("Status", menuItemArray2);
            EventContextMenu.MenuItems.Add("Change Status", menuItemArray1);
            EventContextMenu.MenuItems.Add("Remove Event", new EventHandler(MenuItemRemove_Select));
        }

        /// <summary>
        /// The default statuses are set before InitializeComponent and ContextMenu_Init because the
        /// menus are built from ResStatus.
        /// </summary>
        public ExceptionDaysScheduler()
        {
            ResStatus = new string[2]
            {
        "Holiday",
        "Alternate"
            };
            ResValue = new int[2]
            {
        1,
        2
            };
            ResColor = new Color[3]
            {
        Color.LightBlue,
        Color.LightCoral,
        Color.LightSeaGreen
            };
            InitializeComponent();
            ContextMenu_Init();
            WeekEvents = new SchedEventCollection(new TimeSpan(1, 0, 0, 0));
            MonthComboBox.Items.Clear();
            // Month names come from the current culture through the "MMMM" format.
            for (int month = 1; month < 13; ++month)
            {
                DateTime dateTime = new DateTime(DateTime.Today.Year, month, 1);
                MonthComboBox.Items.Add((object)dateTime.ToString("MMMM"));
            }
            DateTime today = DateTime.Today;
            // Setting SelectedIndex raises SelectedIndexChanged, which runs currentMonth and fills
            // lblAnno.
            MonthComboBox.SelectedIndex = today.Month - 1;
            MonthlyCalendar.FirstDate = new DateTime(today.Year, today.Month, 1, 0, 0, 0, 0);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The SizeChanged handler calls this setter with base.Size, so the calendar takes the
        /// control's new size less 25 pixels of height, which leaves room for the navigation row.
        /// </summary>
        public Size Size
        {
            get
            {
                return new Size(base.Size.Width, base.Size.Height);
            }
            set
            {
                MonthlyCalendar.Size = new Size(base.Size.Width, base.Size.Height - 25);
                base.Size = value;
            }
        }

        public string[] StatusLabel
        {
            set
            {
                ResStatus = value;
                // Menus are rebuilt so they show the new labels; ResValue and ResColor must still
                // have an entry for each label position.
                ContextMenu_Init();
            }
        }

        /// <summary>
        /// Read by the same position as the labels, so it should be at least as long as
        /// StatusLabel.
        /// </summary>
        public int[] StatusValue
        {
            set
            {
                ResValue = value;
            }
        }

        public Color[] StatusColor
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

        public string Title
        {
            get
            {
                return _title;
            }
        }

        public Size DefaultContainerSize
        {
            get
            {
                return _defSize;
            }
        }

        /// <summary>
        /// Adds the calendar's appointments to WeekEvents, then works on a copy with fake events
        /// removed. Each event becomes one slot of month and day values as doubles plus its status.
        /// For example, a range from December 24 to December 26 with status 1 becomes (12, 24, 12,
        /// 26, 1). The year is not stored.
        /// </summary>
        public IValue NewValue
        {
            get
            {
                // The outer array has 25 rows, but only the first DefSchedVal.Fields.Count rows
                // get inner arrays and values.
                IValue[][] array = new IValue[25][];
                for (int index = 0; index < DefSchedVal.Fields.Count; ++index)
                    array[index] = new IValue[5];
                Gen_EventCollfromAppColl(MonthlyCalendar, WeekEvents);
                int index1 = 0;
                SchedEventCollection schedEventCollection = (SchedEventCollection)WeekEvents.Clone();
                schedEventCollection.RemoveFakeEvents();
                foreach (SchedEvent slot in schedEventCollection)
                {
                    // Events beyond the slot count are dropped.
                    if (index1 < DefSchedVal.Fields.Count)
                    {
                        array[index1][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[index1]).Fields[0].CreateValue((object)(double)slot.dateBegin.Month);
                        array[index1][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[index1]).Fields[1].CreateValue((object)(double)slot.dateBegin.Day);
                        array[index1][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[index1]).Fields[2].CreateValue((object)(double)slot.dateEnd.Month);
                        array[index1][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[index1]).Fields[3].CreateValue((object)(double)slot.dateEnd.Day);
                        array[index1][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[index1]).Fields[4].CreateValue((object)slot.Value);
                        ++index1;
                    }
                }
                // Unused slots are padded with zero dates and status 255. IsEventNull treats month
                // 0 as an empty slot when the value is loaded again.
                for (; index1 < DefSchedVal.Fields.Count; ++index1)
                {
                    array[index1][0] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[index1]).Fields[0].CreateValue((object)0.0);
                    array[index1][1] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[index1]).Fields[1].CreateValue((object)0.0);
                    array[index1][2] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[index1]).Fields[2].CreateValue((object)0.0);
                    array[index1][3] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[index1]).Fields[3].CreateValue((object)0.0);
                    array[index1][4] = ((IStructType)((IStructType)DefSchedVal.Type).Fields[index1]).Fields[4].CreateValue((object)255);
                }
                CSchedulerValues cschedulerValues = new CSchedulerValues(DefSchedVal.Type, array);
                IValue newValue = DefSchedVal.Type.CreateValue((object)cschedulerValues);
                // Resets the calendar's first date and the year label to the month chosen in the
                // combo box.
                currentMonth();
                return newValue;
            }
        }

        public IValue DefaultValue
        {
            get
            {
                return DefSchedVal;
            }
            set
            {
                // Values that WOCompiler.checkType rejects are ignored, and the previous value and
                // events are kept.
                if (!WOCompiler.checkType(value.Type))
                    return;
                DefSchedVal = (IStructValue)value;
                if (DefSchedVal == null)
                    throw new InvalidCastException("Valid type for Exception Days Calendar is 40070");
                WeekEvents.Clear();
                foreach (IValue Event in DefSchedVal.Fields)
                {
                    IStructValue Event1 = (IStructValue)Event;
                    // Slots whose start month is 0 or missing are padding and are skipped.
                    if (!IsEventNull(Event1))
                    {
                        INumericValue fields1 = (INumericValue)Event1.Fields[0];
                        INumericValue fields2 = (INumericValue)Event1.Fields[1];
                        INumericValue fields3 = (INumericValue)Event1.Fields[2];
                        INumericValue fields4 = (INumericValue)Event1.Fields[3];
                        IEnumValue fields5 = (IEnumValue)Event1.Fields[4];
                        int startMonth = (int)fields1.ToNumeric();
                        int endMonth = (int)fields3.ToNumeric();
                        int year1 = DateTime.Today.Year;
                        int year2 = DateTime.Today.Year;
                        int day = (int)fields2.ToNumeric();
                        int endDay = (int)fields4.ToNumeric();
                        int status = fields5.ToNumeric();
                        // When the current year is not a leap year, a February 29 start or end
                        // moves to March 1. For example, 2/29–3/10 becomes 3/1–3/10.
                        if (startMonth == 2 && day == 29 && !DateTime.IsLeapYear(year1))
                        {
                            startMonth = 3;
                            day = 1;
                        }
                        if (endMonth == 2 && endDay == 29 && !DateTime.IsLeapYear(year2))
                        {
                            endMonth = 3;
                            endDay = 1;
                        }
                        // A range that wraps past year end (start month greater than end month)
                        // ends in the following year, so the leap check for a February 29 end uses
                        // year2 + 1.
                        if (startMonth > endMonth && endMonth == 2 && endDay == 29 && !DateTime.IsLeapYear(year2 + 1))
                        {
                            endMonth = 3;
                            endDay = 1;
                        }
                        // Months up to the current one are shown in next year's column of the
                        // window, so these events also get a copy one year later.
                        if (startMonth <= DateTime.Today.Month)
                        {
                            // A wrapping range such as 12/20–1/5 starts next year and ends the
                            // year after that.
                            int nextEndYear = startMonth > endMonth ? year2 + 2 : year2 + 1;
                            // The February 29 adjustment is repeated for the years the copy
                            // actually falls in.
                            bool nextBeginMoved = startMonth == 2 && day == 29 && !DateTime.IsLeapYear(year1 + 1);
                            bool nextEndMoved = endMonth == 2 && endDay == 29 && !DateTime.IsLeapYear(nextEndYear);
                            _addEvent(year1 + 1, nextBeginMoved ? 3 : startMonth, nextBeginMoved ? 1 : day, nextEndYear, nextEndMoved ? 3 : endMonth, nextEndMoved ? 1 : endDay, status);
                        }
                        // The this-year copy gets the wrapped end year here. The next-year copy
                        // above already got its own end year, including the wrap.
                        if (startMonth > endMonth)
                            ++year2;
                        // Invalid dates or unknown statuses are dropped inside _addEvent.
                        _addEvent(year1, startMonth, day, year2, endMonth, endDay, status);
                    }
                }
                // The calendar is cleared and filled from the loaded events, then scrolled back to
                // the current month.
                Gen_AppCollfromEventColl(WeekEvents, MonthlyCalendar);
                MonthlyCalendar.FirstDate = new DateTime(DateTime.Today.Year, DateTime.Today.Month, 1, 0, 0, 0, 0);
            }
        }

        /// <summary>
        /// Returns the position of val in ResValue, or ResValue.Length when it is not found.
        /// </summary>
        private int getIndexFromValue(int val)
        {
            int index;
            for (index = 0; index < ResValue.Length && ResValue[index] != val; ++index)
            {
            }
            return index;
        }

        /// <summary>
        /// DateTime throws for impossible dates such as April 31; the catch turns that into a
        /// skipped event. The event is also skipped when the status is not in ResValue. The end is
        /// set to 23:59:59 so the last day is covered.
        /// </summary>
        private void _addEvent(int startYear, int startMonth, int startDay, int endYear, int endMonth, int endDay, int status)
        {
            SchedEvent slot = (SchedEvent)null;
            try
            {
                DateTime dateBegin = new DateTime(startYear, startMonth, startDay, 0, 0, 0, 0);
                DateTime dateEnd = new DateTime(endYear, endMonth, endDay, 23, 59, 59, 0);
                if (isValidStatus(status))
                    slot = new SchedEvent(dateBegin, dateEnd, status);
            }
            catch
            {
            }
            if (slot == null)
                return;
            WeekEvents.Add(slot);
        }

        /// <summary>
        /// One day is subtracted from SelectedDateEnd; _AddAppointment keeps only the date parts of
        /// both bounds.
        /// </summary>
        private void selectAppointment(int index)
        {
            DateTime selectedDateBegin = MonthlyCalendar.SelectedDateBegin;
            DateTime date = MonthlyCalendar.SelectedDateEnd - new TimeSpan(1, 0, 0, 0);
            int index1 = index;
            _addAllAppointments(selectedDateBegin, date, index1);
        }

        /// <summary>
        /// Adds the range, then adds its twin when the first add succeeded and the start month is
        /// not after the current month. A year after the current one moves back by one, and any
        /// other year moves forward. For example, with today in June, a March range one year ahead
        /// also gets a March copy this year, and a June range this year gets one next year.
        /// </summary>
        private void _addAllAppointments(DateTime d1, DateTime d2, int index)
        {
            int year1 = d1.Year;
            int year2 = d2.Year;
            int day1 = d1.Day;
            int day2 = d2.Day;
            int month1 = d1.Month;
            int month2 = d2.Month;
            // A refused first add (over the limit) adds no twin; when the add is skipped for
            // another reason, the result is still true and a twin is attempted.
            if (!_AddAppointment(d1, d2, index) || month1 > DateTime.Today.Month)
                return;
            if (year1 > DateTime.Today.Year)
                --year1;
            else
                ++year1;
            if (year2 > DateTime.Today.Year)
                --year2;
            else
                ++year2;
            // A twin date that does not exist, such as February 29 in a common year, throws and is
            // skipped.
            try
            {
                DateTime d1_1 = new DateTime(year1, month1, day1);
                DateTime d2_1 = new DateTime(year2, month2, day2);
                _AddAppointment(d1_1, d2_1, index);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Adds only when the range is not reversed, no appointment is selected, and no appointment
        /// is found on the start day. Returns false only when the event limit would be exceeded;
        /// otherwise it returns true even if nothing was added.
        /// </summary>
        private bool _AddAppointment(DateTime d1, DateTime d2, int index)
        {
            bool flag = true;
            ExtendedAppointment firstSelected = (ExtendedAppointment)MonthlyCalendar.Appointments.FirstSelected;
            if (d2 >= d1 && firstSelected == null && MonthlyCalendar.Appointments.Find(d1).Length == 0)
            {
                firstSelected = new ExtendedAppointment();
                firstSelected.DateBegin = new DateTime(d1.Year, d1.Month, d1.Day);
                firstSelected.DateEnd = new DateTime(d2.Year, d2.Month, d2.Day);
                firstSelected.BusyColor = Color.Navy;
                firstSelected.BackColor = ResColor[index];
                firstSelected.Text = ResStatus[index];
                firstSelected.Status = ResValue[index];
                firstSelected.AllDay = true;
                // Checks the limit by simulating the packed event list with the new appointment
                // included and comparing its count with the slot count.
                if (_simulateAddEvent(firstSelected).Count > DefSchedVal.Fields.Count)
                {
                    int num = (int)MessageBox.Show("The number of events exceeds the limits.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    flag = false;
                }
                else
                {
                    MonthlyCalendar.Appointments.Add((Appointment)firstSelected);
                    ((Appointment)firstSelected).EnsureVisible();
                    MonthlyCalendar.Refresh();
                    // WeekEvents is regenerated so it matches the calendar after the add.
                    Rebuild_SchedEventCollection();
                }
            }
            return flag;
        }

        /// <summary>
        /// Builds a separate collection from the current appointments plus the candidate, sorted
        /// and packed the same way NewValue would see it, without touching WeekEvents or the
        /// calendar.
        /// </summary>
        private SchedEventCollection _simulateAddEvent(ExtendedAppointment ap)
        {
            SchedEventCollection schedEventCollection1 = new SchedEventCollection(new TimeSpan(1, 0, 0, 0));
            foreach (ExtendedAppointment extendedAppointment in (CollectionBase)MonthlyCalendar.Appointments)
            {
                SchedEvent slot = new SchedEvent(((Appointment)extendedAppointment).DateBegin, ((Appointment)extendedAppointment).DateEnd, extendedAppointment.Status);
                schedEventCollection1.Add(slot);
            }
            SchedEvent slot1 = new SchedEvent(((Appointment)ap).DateBegin, ((Appointment)ap).DateEnd, ap.Status);
            schedEventCollection1.Add(slot1);
            schedEventCollection1.SortList();
            schedEventCollection1.Pack();
            schedEventCollection1.RemoveFakeEvents();
            return schedEventCollection1;
        }

        /// <summary>
        /// Changing SelectedIndex triggers currentMonth through SelectedIndexChanged; index 11
        /// wraps to 0.
        /// </summary>
        private void nextMonth()
        {
            int num = MonthComboBox.SelectedIndex + 1;
            if (num > 11)
                num = 0;
            MonthComboBox.SelectedIndex = num;
        }

        /// <summary>
        /// Months before today's month belong to next year in the rolling window. For example, with
        /// today in August, combo index 2 (March) shows March of next year and the label shows that
        /// year.
        /// </summary>
        private void currentMonth()
        {
            int month = MonthComboBox.SelectedIndex + 1;
            int year = DateTime.Today.Year;
            if (month < DateTime.Today.Month)
                ++year;
            MonthlyCalendar.FirstDate = new DateTime(year, month, 1, 0, 0, 0, 0);
            lblAnno.Text = "" + (object)year;
        }

        private void previousMonth()
        {
            int num = MonthComboBox.SelectedIndex - 1;
            if (num < 0)
                num = 11;
            MonthComboBox.SelectedIndex = num;
        }

        /// <summary>
        /// Month 0, or a missing first field, marks an empty slot; NewValue writes this padding.
        /// </summary>
        private bool IsEventNull(IValue Event)
        {
            bool flag = false;
            INumericValue fields = (INumericValue)((IStructValue)Event).Fields[0];
            if (fields == null || fields.ToNumeric() == 0.0)
                flag = true;
            return flag;
        }

        private bool isValidStatus(int n)
        {
            for (int index = 0; index < ResValue.Length; ++index)
            {
                if (ResValue[index] == n)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Appends one SchedEvent per appointment without clearing EveColl, so callers clear it
        /// first when they need a fresh list. Sorting and packing happen only with two or more
        /// events. When Pack returns true, the calendar is rebuilt from the packed list so it shows
        /// the merged result.
        /// </summary>
        private void Gen_EventCollfromAppColl(ComponentGo.Calendars.MonthlyCalendar MonthlyCalendar, SchedEventCollection EveColl)
        {
            foreach (ExtendedAppointment extendedAppointment in (CollectionBase)MonthlyCalendar.Appointments)
            {
                SchedEvent slot = new SchedEvent(((Appointment)extendedAppointment).DateBegin, ((Appointment)extendedAppointment).DateEnd, extendedAppointment.Status);
                EveColl.Add(slot);
            }
            if (EveColl.Count <= 1)
                return;
            EveColl.SortList();
            if (!EveColl.Pack())
                return;
            Gen_AppCollfromEventColl(EveColl, MonthlyCalendar);
        }

        /// <summary>
        /// Replaces every appointment. Each end is stretched to 23:59:59 of its day, and events
        /// whose status is not in ResValue are not shown.
        /// </summary>
        private void Gen_AppCollfromEventColl(SchedEventCollection EveColl, ComponentGo.Calendars.MonthlyCalendar MonthlyCalendar)
        {
            ((CollectionBase)MonthlyCalendar.Appointments).Clear();
            foreach (SchedEvent slot in EveColl)
            {
                ExtendedAppointment extendedAppointment = new ExtendedAppointment(slot.dateBegin, new DateTime(slot.dateEnd.Year, slot.dateEnd.Month, slot.dateEnd.Day, 23, 59, 59), slot.Value);
                extendedAppointment.BusyColor = Color.Navy;
                extendedAppointment.Status = slot.Value;
                int num = 0;
                foreach (int value in ResValue)
                {
                    if (ResValue[num] == slot.Value)
                        break;
                    ++num;
                }
                if (num < ResValue.Length)
                {
                    extendedAppointment.BackColor = ResColor[num];
                    extendedAppointment.Text = ResStatus[num];
                    extendedAppointment.AllDay = true;
                    MonthlyCalendar.Appointments.Add((Appointment)extendedAppointment);
                }
            }
            MonthlyCalendar.Refresh();
        }

        private void Rebuild_SchedEventCollection()
        {
            WeekEvents.Clear();
            Gen_EventCollfromAppColl(MonthlyCalendar, WeekEvents);
        }

        /// <summary>
        /// Handlers are wired here, and ContextMenu_Init runs after this method because it uses the
        /// menus created here.
        /// </summary>
        private void InitializeComponent()
        {
            ResourceManager resources = new ResourceManager(typeof(ExceptionDaysScheduler));
            MonthlyCalendar = new ComponentGo.Calendars.MonthlyCalendar();
            MonthComboBox = new ComboBox();
            EventContextMenu = new ContextMenu();
            button_next = new Button();
            button_prev = new Button();
            StatusContextMenu = new ContextMenu();
            lblAnno = new Label();
            SuspendLayout();
            MonthlyCalendar.EnableEditInPlace = false;
            MonthlyCalendar.FreeDay = ComponentGo.Calendars.FreeDays.None;
            MonthlyCalendar.FreeHourColor = Color.White;
            MonthlyCalendar.Location = new Point(0, 24);
            MonthlyCalendar.Name = "MonthlyCalendar";
            MonthlyCalendar.ScrollBars = ScrollBars.None;
            MonthlyCalendar.Size = new Size(336, 280);
            MonthlyCalendar.TabIndex = 0;
            MonthlyCalendar.TodayMarkerVisible = false;
            MonthlyCalendar.WorkHourColor = Color.White;
            MonthlyCalendar.WorkHourColorSecond = Color.FromArgb(224, 224, 224);
            MonthlyCalendar.KeyDown += new KeyEventHandler(MonthlyCalendar_KeyDown);
            MonthlyCalendar.SelectionChanged += new AppointmentEventHandler(MonthlyCalendar_SelectionChanged);
            MonthlyCalendar.MouseDown += new MouseEventHandler(MonthlyCalendar_MouseDown);
            MonthlyCalendar.Default += new EventHandler(MonthlyCalendar_Default);
            MonthlyCalendar.AppointmentChanged += new AppointmentEventHandler(MonthlyCalendar_AppointmentChanged);
            MonthlyCalendar.MouseUp += new MouseEventHandler(MonthlyCalendar_MouseUp);
            MonthComboBox.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            MonthComboBox.Location = new Point(24, 0);
            MonthComboBox.MaxDropDownItems = 12;
            MonthComboBox.Name = "MonthComboBox";
            MonthComboBox.Size = new Size(121, 21);
            MonthComboBox.TabIndex = 3;
            MonthComboBox.SelectedIndexChanged += new EventHandler(MonthComboBox_SelectedIndexChanged);
            button_next.FlatStyle = FlatStyle.Popup;
            button_next.Image = (Image)resources.GetObject("button_next.Image");
            button_next.Location = new Point(144, 0);
            button_next.Name = "button_next";
            button_next.Size = new Size(21, 21);
            button_next.TabIndex = 4;
            button_next.Text = ">";
            button_next.Click += new EventHandler(button_next_Click);
            button_prev.FlatStyle = FlatStyle.Popup;
            button_prev.Image = (Image)resources.GetObject("button_prev.Image");
            button_prev.Location = new Point(0, 0);
            button_prev.Name = "button_prev";
            button_prev.Size = new Size(21, 21);
            button_prev.TabIndex = 4;
            button_prev.Text = "<";
            button_prev.Click += new EventHandler(button_prev_Click);
            lblAnno.Font = new Font("Verdana", 12f, FontStyle.Bold | FontStyle.Italic, GraphicsUnit.Point, (byte)0);
            lblAnno.Location = new Point(176, 0);
            lblAnno.Name = "lblAnno";
            lblAnno.Size = new Size(72, 16);
            lblAnno.TabIndex = 5;
            lblAnno.Text = "ANNO";
            Controls.Add((Control)lblAnno);
            Controls.Add((Control)button_next);
            Controls.Add((Control)MonthComboBox);
            Controls.Add((Control)MonthlyCalendar);
            Controls.Add((Control)button_prev);
            Name = "ExceptionDaysScheduler";
            Size = new Size(336, 320);
            SizeChanged += new EventHandler(ExceptionDaysScheduler_SizeChanged);
            ResumeLayout(false);
        }

        private void MenuItemRemove_Select(object sender, EventArgs e)
        {
            RemoveEvents();
        }

        /// <summary>
        /// Removes each selected appointment and, when its start month is not after the current
        /// month, also removes the first appointment on the twin's start day. The twin year follows
        /// the same one-year rule as _addAllAppointments. An impossible twin date or a missing twin
        /// throws, and the catch skips it.
        /// </summary>
        private void RemoveEvents()
        {
            foreach (Appointment selected in MonthlyCalendar.Appointments.Selected)
            {
                DateTime dateBegin = selected.DateBegin;
                DateTime dateEnd = selected.DateEnd;
                int year1 = dateBegin.Year;
                int year2 = dateEnd.Year;
                int month1 = dateBegin.Month;
                int month2 = dateEnd.Month;
                MonthlyCalendar.Appointments.Remove(selected);
                if (month1 <= DateTime.Today.Month)
                {
                    if (year1 > DateTime.Today.Year)
                        --year1;
                    else
                        ++year1;
                    if (year2 > DateTime.Today.Year)
                        --year2;
                    else
                        ++year2;
                    try
                    {
                        DateTime d1 = new DateTime(year1, month1, dateBegin.Day);
                        DateTime d2 = new DateTime(year2, month2, dateEnd.Day);
                        Appointment appointment = MonthlyCalendar.Appointments.FindFirst(d1);
                        MonthlyCalendar.Appointments.Remove(appointment);
                    }
                    catch
                    {
                    }
                }
            }
            Rebuild_SchedEventCollection();
        }

        /// <summary>
        /// The submenu item's Index is the status position, so it picks the matching code and
        /// colour; the label is taken from the item text.
        /// </summary>
        private void MenuItemStatus_Select(object sender, EventArgs e)
        {
            foreach (ExtendedAppointment extendedAppointment in MonthlyCalendar.Appointments.Selected)
            {
                extendedAppointment.Status = ResValue[((MenuItem)sender).Index];
                extendedAppointment.BackColor = ResColor[((MenuItem)sender).Index];
                extendedAppointment.Text = ((MenuItem)sender).Text;
            }
            Rebuild_SchedEventCollection();
        }

        /// <summary>
        /// Creates an event, and its twin where applicable, over the current selection with the
        /// chosen status, then re-syncs the month view.
        /// </summary>
        private void MenuStatus_Select(object sender, EventArgs e)
        {
            selectAppointment(((MenuItem)sender).Index);
            MonthlyCalendar.Refresh();
            currentMonth();
        }

        private void MonthlyCalendar_Default(object sender, EventArgs e)
        {
            // Opens at the last mouse-down point because this event carries no position.
            StatusContextMenu.Show((Control)this, clickPoint);
        }

        /// <summary>
        /// A right click on an appointment selects it and opens the event menu. A right click on a
        /// day outside the current selection first collapses the selection to that day, so the
        /// status menu acts on the clicked day.
        /// </summary>
        private void MonthlyCalendar_MouseUp(object sender, MouseEventArgs e)
        {
            Point pt = new Point(e.X, e.Y);
            Appointment appointment = MonthlyCalendar.HitAppointmentTest(pt);
            if (e.Button == MouseButtons.Right)
            {
                if (appointment != null)
                {
                    appointment.Selected = true;
                    EventContextMenu.Show((Control)this, pt);
                }
                else
                {
                    DateTime dateTime = MonthlyCalendar.HitDateTimeTest(pt);
                    DateTime selectedDateBegin = MonthlyCalendar.SelectedDateBegin;
                    DateTime selectedDateEnd = MonthlyCalendar.SelectedDateEnd;
                    if (dateTime < selectedDateBegin || dateTime > selectedDateEnd)
                        selectedDateBegin = selectedDateEnd = dateTime;
                    MonthlyCalendar.SelectedDateBegin = selectedDateBegin;
                    MonthlyCalendar.SelectedDateEnd = selectedDateEnd;
                    StatusContextMenu.Show((Control)this, clickPoint);
                }
            }
            MonthlyCalendar.Refresh();
        }

        private void ExceptionDaysScheduler_SizeChanged(object sender, EventArgs e)
        {
            // Routes the new size through the Size setter so the calendar is resized too.
            Size = base.Size;
        }

        private void MonthComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            currentMonth();
        }

        private void button_next_Click(object sender, EventArgs e)
        {
            nextMonth();
        }

        private void button_prev_Click(object sender, EventArgs e)
        {
            previousMonth();
        }

        /// <summary>
        /// The clone keeps the appointment's dates from before any drag that follows.
        /// </summary>
        private void MonthlyCalendar_MouseDown(object sender, MouseEventArgs e)
        {
            clickPoint = new Point(e.X, e.Y);
            Appointment pressed = MonthlyCalendar.HitAppointmentTest(clickPoint);
            if (pressed != null)
                _selectedApp = pressed.Clone();
        }

        /// <summary>
        /// After a move, the twin is searched for by the pre-move dates. It is looked for one year
        /// earlier by start date, then by end date, then one year later by start date and end date.
        /// The first twin found is removed together with the changed appointment, and the changed
        /// range is added again with a fresh twin. appMoved lets the next selection change take a
        /// new snapshot.
        /// </summary>
        private void MonthlyCalendar_AppointmentChanged(object sender, AppointmentEventArgs args)
        {
            DateTime dateBegin = args.Appointment.DateBegin;
            DateTime dateEnd = args.Appointment.DateEnd;
            DateTime d1 = shiftYear(dateBegin, -1);
            DateTime d2 = shiftYear(dateEnd, -1);
            if (args.Reason == AppointmentChangeReason.Move)
            {
                dateBegin = _selectedApp.DateBegin;
                dateEnd = _selectedApp.DateEnd;
                d1 = shiftYear(dateBegin, -1);
                d2 = shiftYear(dateEnd, -1);
                appMoved = true;
            }
            if (!RelocateAppointment(MonthlyCalendar.Appointments.Find(d1), args.Appointment) && !RelocateAppointment(MonthlyCalendar.Appointments.Find(d2), args.Appointment))
            {
                DateTime d1_1 = shiftYear(dateBegin, 1);
                DateTime d2_1 = shiftYear(dateEnd, 1);
                if (!RelocateAppointment(MonthlyCalendar.Appointments.Find(d1_1), args.Appointment))
                    RelocateAppointment(MonthlyCalendar.Appointments.Find(d2_1), args.Appointment);
            }
            Rebuild_SchedEventCollection();
        }

        /// <summary>
        /// A date that does not exist in the other year has no copy there.
        /// </summary>
        private DateTime shiftYear(DateTime d, int years)
        {
            if (d.Month == 2 && d.Day == 29 && !DateTime.IsLeapYear(d.Year + years))
                return DateTime.MinValue;
            // The time of day is kept so the shifted value looks up the same moment in the other
            // year.
            return new DateTime(d.Year + years, d.Month, d.Day, d.Hour, d.Minute, d.Second);
        }

        /// <summary>
        /// Returns true only when a twin was found. The twin and ap are both removed, and ap's
        /// range is re-added through _addAllAppointments, which creates a matching twin again.
        /// </summary>
        private bool RelocateAppointment(Appointment[] ext, Appointment ap)
        {
            bool flag = false;
            if (ext.Length != 0)
            {
                flag = true;
                MonthlyCalendar.Appointments.Remove(ext[0]);
                MonthlyCalendar.Appointments.Remove(ap);
                _addAllAppointments(((Appointment)ap).DateBegin, ((Appointment)ap).DateEnd, getIndexFromValue(((ExtendedAppointment)ap).Status));
                currentMonth();
            }
            return flag;
        }

        private void MonthlyCalendar_SelectionChanged(object sender, AppointmentEventArgs args)
        {
            // Only the first selection change after a move, or after start-up, refreshes
            // _selectedApp.
            if (!appMoved || args.Appointment == null)
                return;
            _selectedApp = args.Appointment.Clone();
            appMoved = false;
        }

        /// <summary>
        /// PageUp and PageDown change the month directly. Left, Right, Up and Down change it only
        /// when the selection's start has reached the edge of the month shown in the combo box,
        /// such as day 1 after Right. Delete removes the selected events and their twins.
        /// </summary>
        private void MonthlyCalendar_KeyDown(object sender, KeyEventArgs e)
        {
            DateTime selectedDateBegin = MonthlyCalendar.SelectedDateBegin;
            switch (e.KeyCode)
            {
                case Keys.Prior:
                    previousMonth();
                    break;
                case Keys.End:
                    break;
                case Keys.Home:
                    break;
                case Keys.Left:
                    if (selectedDateBegin.Day != DateTime.DaysInMonth(selectedDateBegin.Year, selectedDateBegin.Month))
                        break;
                    previousMonth();
                    break;
                case Keys.Up:
                    if (selectedDateBegin.Month >= MonthComboBox.SelectedIndex + 1)
                        break;
                    previousMonth();
                    break;
                case Keys.Right:
                    if (selectedDateBegin.Day != 1)
                        break;
                    nextMonth();
                    break;
                case Keys.Down:
                    if (selectedDateBegin.Month <= MonthComboBox.SelectedIndex + 1)
                        break;
                    nextMonth();
                    break;
                case Keys.Next:
                    nextMonth();
                    break;
                case Keys.Delete:
                    RemoveEvents();
                    break;
            }
        }

        /// <summary>
        /// Backs the read-only Title property.
        /// </summary>
        internal void setTitle(string s)
        {
            _title = s;
        }

        /// <summary>
        /// Backs the read-only DefaultContainerSize property.
        /// </summary>
        internal void setSize(Size s)
        {
            _defSize = s;
        }
    }
}
