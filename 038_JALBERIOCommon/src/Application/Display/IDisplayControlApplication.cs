/*
 * Exposes, as read-only lists, what a display takes from a control application: permanent and
 * volatile items, the three scheduler kinds, device applications, events, trends and trend data.
 * It also reports whether the control application was generated from the master.
 */
using System;
using JALBERIO.Utilities.Collections.Generics;  // for IReadOnlyList<T>
using JALBERIO.Common.Items;   // for IApplicationItem
using JALBERIO.Common.Events;  // for ILogicEvent
using JALBERIO.Common.Trends;  // for ITrend

namespace JALBERIO.Common.Application.Display
{
    /// <summary>
    /// Interface for a control application for a display
    /// </summary>
    public interface IDisplayControlApplication : ICloneable
    {
        IReadOnlyList<IApplicationItem> PermanentItems { get; }
        IReadOnlyList<IApplicationItem> VolatileItems { get; }
        IReadOnlyList<IApplicationItem> OnOffSchedulers { get; }
        IReadOnlyList<IApplicationItem> WeekSchedulers { get; }
        IReadOnlyList<IApplicationItem> CalendarSchedulers { get; }
        IReadOnlyList<IDisplayDeviceApplication> DeviceApplications { get; }
        IReadOnlyList<ILogicEvent> Events { get; }
        /// <summary>
        /// This is a second event list next to Events, and which events go into it is decided by
        /// the implementation.
        /// </summary>
        IReadOnlyList<ILogicEvent> EventsNotUI { get; }
        IReadOnlyList<ITrend> Trends { get; }
        string GetAssemblyName(JALBERIO.Common.Items.IItem devItem);
        bool IsGeneratedFromMaster { get; }
    }
}
