using JALBERIO.Utilities.Collections.Generics;  // for IReadOnlyList<T>
using JALBERIO.Common.Items;     // for IDeviceItem
using JALBERIO.Common.Devices;   // for IDevice

namespace JALBERIO.Common.Application.Display
{
    /// <summary>
    /// Interface for some display relevant values for a device application
    /// </summary>
    public interface IDisplayDeviceApplication
    {
        /// <summary>
        /// Read-only item lists of one device application, grouped by kind for display use.
        /// </summary>
        IReadOnlyList<IDeviceItem> PermanentItems { get; }
        IReadOnlyList<IDeviceItem> VolatileItems { get; }
        IReadOnlyList<IDeviceItem> OnOffSchedulers { get; }
        IReadOnlyList<IDeviceItem> WeekSchedulers { get; }
        IReadOnlyList<IDeviceItem> CalendarSchedulers { get; }
        IReadOnlyList<IObjectItem> ObjectItems { get; }
        /// <summary>
        /// True when this application runs on a master or stand-alone device.
        /// </summary>
        bool IsMasterOrStandAloneApplication { get; }
        IDevice Device { get; }
    }
}
