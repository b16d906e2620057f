/*
 * Adds a scheduler to the display application for each on/off, week and calendar scheduler item of
 * the control application that has none yet, one kind at a time through pAddSchedulers. Running it
 * again adds only the items not yet covered.
 */
using System;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Items;
using JALBERIO.FX.Displays.Points;

namespace JALBERIO.FX.Displays.Schedulers
{
    /// <summary>
    /// Gives the display application a scheduler for each on/off, week and calendar scheduler item
    /// of its control application it does not hold yet, when the display supports that kind.
    /// New schedulers are inactive, with password level 0.
    /// </summary>
    internal class SchedulerBuilder
    {
        private DisplayApplication _application;

        internal SchedulerBuilder(DisplayApplication application)
        {
            _application = application;
        }

        internal void BuildSchedulers()
        {
            if (_application.ControlApplication == null)
            {
                return;
            }
            pAddSchedulers(_application.ControlApplication.OnOffSchedulers, PointTypeEnum.OnOffScheduler);
            pAddSchedulers(_application.ControlApplication.WeekSchedulers, PointTypeEnum.WeekScheduler);
            // Calendar scheduler items get the ExceptionDay point type.
            pAddSchedulers(_application.ControlApplication.CalendarSchedulers, PointTypeEnum.ExceptionDay);
        }

        private void pAddSchedulers(System.Collections.Generic.IEnumerable<IApplicationItem> items, PointTypeEnum typeId)
        {
            IPointType type = _application.Display.PointsInfo.GetPointType(typeId);
            // A display that has no point type for this kind gets no schedulers of it.
            if (items == null || type == null)
            {
                return;
            }
            ILevel level = _application.Display.AccountsInfo.GetLevel(0);
            foreach (IApplicationItem item in items)
            {
                // The lookup by item key and numeric type ID keeps existing schedulers and their
                // settings.
                if (_application.SchedulersContainer.GetScheduler(item.Key, item.Type.NumericID) == null)
                {
                    // The item name is passed through GetFlat together with the display's maximum
                    // scheduler-name length.
                    string name = (_application.Display.CharactersInfo as CharactersInfo).GetFlat(item.Name, _application.Display.PointsInfo.MaxSchedulersLength);
                    _application.ApplicationSchedulers.Add(new ApplicationScheduler(type, item, name, level, _application));
                }
            }
        }
    }
}
