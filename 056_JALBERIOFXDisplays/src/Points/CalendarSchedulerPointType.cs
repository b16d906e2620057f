using System;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.Points
{
    /// <summary>
    /// Point type of the calendar schedulers: besides the scheduler states, the month names and
    /// the week day names the display shows.
    /// </summary>
    [Serializable()]
    internal class CalendarSchedulerPointType : SchedulerPointType
    {
        private ObservableSet<IEnumStatus> _monthNames;
        private ObservableSet<IEnumStatus> _weekDays;

        internal CalendarSchedulerPointType(int id, string name, int fwCode, ObservableSet<IEnumStatus> statuses, ObservableSet<IEnumStatus> monthNames, ObservableSet<IEnumStatus> weekDays)
            : base(id, name, fwCode, statuses)
        {
            _monthNames = monthNames;
            _weekDays = weekDays;
        }

        public ObservableSet<IEnumStatus> AvailableMonthNames
        {
            get { return _monthNames; }
        }

        public ObservableSet<IEnumStatus> AvailableWeekDays
        {
            get { return _weekDays; }
        }
    }
}
