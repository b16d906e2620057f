/*
 * Holds a set of application schedulers and looks one up by key and SNVT. It counts the active
 * ones. It also keeps the on-off, week and calendar schedulers as settable strings, each exposed
 * as its own stream property.
 */
using System;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Schedulers
{
    /// <summary>
    /// Interface for the scheduler container optimized for storage
    /// </summary>
    public interface ICompilableSchedulerContainer : ICloneable
    {
        IApplicationScheduler GetScheduler(String schKey, Int32 SNVT);
        ObservableSet<IApplicationScheduler> ApplicationSchedulers { get; }		
        Int32 CountActiveSchedulers();
        
        String OnOffSchedulerStream { get; set; }
        String WeekSchedulerStream { get; set; }
        String CalendarSchedulerStream { get; set; }
    }
}
