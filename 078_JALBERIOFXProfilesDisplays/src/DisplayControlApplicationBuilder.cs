/*
 * Turns an application and one of its device applications into a display control application.
 * Build fixes the order of the steps. First, the current device's key decides master mode. Then
 * the network profile fills permanents, volatiles and schedulers, and the device applications are
 * wrapped. After that, surplus calendar schedulers are pruned, and events, trends and, in master
 * mode only, services are attached. The builder keeps the current device application, the first
 * device application and the device list in fields between these steps, so later steps read what
 * earlier ones stored and one instance serves one Build call at a time.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace JALBERIO.FX.Profiles.Displays
{
    /// <summary>
    /// Simple Builder for the DisplayControlApplication
    /// </summary>
    public class DisplayControlApplicationBuilder
    {
        //we define the ID for CALENDAR_ID here since it does not exist anywhere else
        private const int CALENDAR_ID = 1103;

        /// <summary>
        /// First entry of the application's device list, set by LoadDeviceApplication;
        /// AddDeviceItems compares against it by reference to leave it out of the non-master
        /// entries.
        /// </summary>
        private JALBERIO.Common.Application.IDeviceApplication _mainDeviceApplication;
        /// <summary>
        /// Device application passed to Build; it always becomes entry 0 of the display device
        /// list.
        /// </summary>
        private JALBERIO.Common.Application.IDeviceApplication _currentDeviceApplication;
        /// <summary>
        /// Every device application of the application, walked by AddDeviceItems in master mode
        /// only.
        /// </summary>
        private JALBERIO.Common.Application.IDeviceApplications _devApplications;
        //default to generate from master
        private bool _isGeneratedFromMaster = true;

        /// <summary>
        /// Constructor of the DisplayControlApplication Builder
        /// </summary>
        public DisplayControlApplicationBuilder()
        {
        }

        /// <summary>
        /// Creation of the ControlDisplayApplication
        /// </summary>
        public JALBERIO.Common.Application.Display.IDisplayControlApplication Build(JALBERIO.Common.Application.IApplication app, JALBERIO.Common.Application.IDeviceApplication devApp)
        {
            _currentDeviceApplication = devApp;
            // Master mode holds only for the exact key "D1"; any other key, including "d1", builds
            // a view with empty network-profile lists, only the current device entry and no
            // services.
            _isGeneratedFromMaster = devApp.Key == "D1";
            DisplayControlApplication ctrApp = new DisplayControlApplication(devApp.Name, _isGeneratedFromMaster);
            // The network profile is read before the devices are wrapped, but both only fill
            // lists; the calendar pruning below needs both done first.
            this.AddNetworkprofile(app.NetworkProfile, ctrApp);
            this.LoadDeviceApplication(app.DeviceApplications, ctrApp);
            // Needs the fields set by LoadDeviceApplication, and CheckCalendarScheduler reads the
            // scheduler lists and device entries set by the steps before it, so these calls keep
            // this order.
            this.AddDeviceItems(ctrApp);
            this.CheckCalendarScheduler(ctrApp);
            // Events are set before trends because AddTrends appends the trend event to the event
            // list when one already exists.
            this.AddEvents(devApp.Events, ctrApp);
            this.AddTrends(devApp.TrendContainer.Trends, devApp.TrendContainer.TrendEvent, ctrApp);
            this.AddServices(app, ctrApp);
            return ctrApp;
        }


        /// <summary>
        /// Removing than # of calendar > 1   BUG #30172
        /// </summary>
        private void CheckCalendarScheduler(DisplayControlApplication ctrApp)
        {
            //check if it respects requirements
            if (ctrApp.CalendarSchedulers.Count > 1)
            {
                //try to remove calendars not connected
                RemoveNotConnectedCalendars(ctrApp);
                //check again
                if (ctrApp.CalendarSchedulers.Count > 1)
                {
                    //try to remove calendar connected to device but not to first master item
                    RemoveSlaveConnectedCalendars(ctrApp);
                }
            }

            //if the master only has 1 calendar then clear the calendars of the devices
            if (ctrApp.CalendarSchedulers.Count == 1)
            {
                // With exactly one top-level calendar left, every device entry drops its own
                // calendars. Index 0 is always present in DeviceApplications, because
                // AddDeviceItems adds the current device first, which the later steps rely on.
                foreach (JALBERIO.Common.Application.Display.IDisplayDeviceApplication dda in ctrApp.DeviceApplications)
                {
                    ((WritableList<JALBERIO.Common.Items.IDeviceItem>)dda.CalendarSchedulers).Clear();
                }
            }

            //if we have more than one device that has calendarscheduler, remove the ones from the other ones
            int count = 0;
            // Totals calendars across all device entries; after the step above this is zero
            // whenever exactly one top-level calendar remains.
            foreach (JALBERIO.Common.Application.Display.IDisplayDeviceApplication dda in ctrApp.DeviceApplications)
            {
                count += dda.CalendarSchedulers.Count;
            }

            if (count > 1)
            {
                // Starts at 1 so only entry 0, the current device, keeps its calendars. Example:
                // per-entry counts 2, 1 and 0 give a total of 3, entries 1 and 2 are cleared, and
                // entry 0 still holds 2 for the trim below.
                for (int i = 1; i < ctrApp.DeviceApplications.Count; i++)
                {
                    ((WritableList<JALBERIO.Common.Items.IDeviceItem>)ctrApp.DeviceApplications[i].CalendarSchedulers).Clear();
                }
            }


            // Trims entry 0 to its first calendar, so at most one device-level calendar survives.
            if (ctrApp.DeviceApplications[0].CalendarSchedulers.Count > 1)
            {
                // The bound is read once before the list shrinks: for 3 calendars it is 2, so two
                // RemoveAt calls run and one calendar remains.
                for (int i = 0, n = (ctrApp.DeviceApplications[0].CalendarSchedulers.Count - 1); i < n; i++)
                {
                    ((WritableList<JALBERIO.Common.Items.IDeviceItem>)ctrApp.DeviceApplications[0].CalendarSchedulers).RemoveAt(1);
                }
            }
        }

        /// <summary>
        /// From slaves !
        /// </summary>
        private void RemoveSlaveConnectedCalendars(DisplayControlApplication ctrApp)
        {
            // Candidates are collected first and removed afterwards, since removing from
            // CalendarSchedulers while enumerating it would break the loop.
            List<JALBERIO.Common.Items.IApplicationItem> itemsToRemove = new List<JALBERIO.Common.Items.IApplicationItem>();
            foreach (JALBERIO.Common.Items.IApplicationItem item in ctrApp.CalendarSchedulers)
            {
                JALBERIO.Common.Items.ISource source = item as JALBERIO.Common.Items.ISource;
                // Keeps only calendars whose first connected device item has a key starting with
                // "D1". A source with no device-item target makes GetConnectedDeviceItem return
                // null, and such a calendar is removed as well.
                JALBERIO.Common.Items.IDeviceItem devItem = this.GetConnectedDeviceItem(source);
                if (devItem == null || !devItem.Key.StartsWith("D1"))
                {
                    itemsToRemove.Add(source as JALBERIO.Common.Items.IApplicationItem);
                }
            }

            // RemoveCalendars spares the first candidate when every calendar qualifies, so this
            // step cannot empty the list.
            RemoveCalendars(ctrApp, itemsToRemove);
        }


        /// <summary>
        /// From D1 - remove each schduler that has no connection to the calendar fwID 1103
        /// </summary>
        private void RemoveNotConnectedCalendars(DisplayControlApplication ctrApp)
        {
            List<JALBERIO.Common.Items.IApplicationItem> itemsToRemove = new List<JALBERIO.Common.Items.IApplicationItem>();
            foreach (JALBERIO.Common.Items.IApplicationItem item in ctrApp.CalendarSchedulers)
            {
                JALBERIO.Common.Items.ISource source = item as JALBERIO.Common.Items.ISource;
                // A calendar counts as connected when its target chain reaches a native object
                // whose FwID equals CALENDAR_ID.
                JALBERIO.Common.Objects.INativeObject obj = GetConnectedCalendarObject(source);
                if (obj == null)
                {
                    itemsToRemove.Add(source as JALBERIO.Common.Items.IApplicationItem);
                }
            }

            RemoveCalendars(ctrApp, itemsToRemove);
        }

        /// <summary>
        /// Gets rid of the schedulers that we don't want
        /// </summary>
        private void RemoveCalendars(DisplayControlApplication ctrApp, List<JALBERIO.Common.Items.IApplicationItem> itemsToRemove)
        {
            // When every scheduler is marked, the first marked one is spared; since candidates are
            // collected in CalendarSchedulers order, that is the first scheduler. Example: 3
            // schedulers, all marked, gives startIndex 1, so items 1 and 2 are removed and one
            // remains; with 2 of 3 marked, startIndex is 0 and both go.
            int startIndex = (itemsToRemove.Count == ctrApp.CalendarSchedulers.Count) ? 1 : 0;

            int count = itemsToRemove.Count;
            for (int i = startIndex; i < count; i++)
            {
                JALBERIO.Common.Items.IApplicationItem item = itemsToRemove[i];
                ((WritableList<JALBERIO.Common.Items.IApplicationItem>)ctrApp.CalendarSchedulers).Remove(item);
            }
        }


        /// <summary>
        /// Gets the first deviceitem it can find | BUG #30172
        /// </summary>
        private JALBERIO.Common.Items.IDeviceItem GetConnectedDeviceItem(JALBERIO.Common.Items.ISource item)
        {
            // Returns the first direct target that is a device item, or null when Targets has
            // none; deeper links are not followed.
            JALBERIO.Common.Items.IDeviceItem result = null;
            foreach (JALBERIO.Common.Items.ITarget trg in item.Targets)
            {
                if (trg is JALBERIO.Common.Items.IDeviceItem)
                {
                    result = trg as JALBERIO.Common.Items.IDeviceItem;
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// gets the first connected Calendar with FWID=1103 | BUG #30172
        /// </summary>
        private JALBERIO.Common.Objects.INativeObject GetConnectedCalendarObject(JALBERIO.Common.Items.ISource item)
        {
            return this.NavigateTargetsToObject(item, CALENDAR_ID);
        }

        /// <summary>
        /// seek for the first appobject with the fwID in the target chain
        /// </summary>
        private JALBERIO.Common.Objects.INativeObject NavigateTargetsToObject(JALBERIO.Common.Items.ISource item, int fwId)
        {
            // Depth-first search over the target chain; null comes back when nothing matches.
            JALBERIO.Common.Objects.INativeObject result = null;
            foreach (JALBERIO.Common.Items.ITarget trg in item.Targets)
            {
                if (trg is JALBERIO.Common.Items.IObjectItem)
                {
                    JALBERIO.Common.Items.IObjectItem outItem = trg as JALBERIO.Common.Items.IObjectItem;
                    JALBERIO.Common.Objects.IAppObject obj = outItem.ContainerObject;
                    if (obj is JALBERIO.Common.Objects.IMacroObject)
                    {
                        // An output of a macro object is searched through its own targets, and the
                        // loop stops here with that result even if it is null, so later sibling
                        // targets are not examined.
                        result = this.NavigateTargetsToObject(trg as JALBERIO.Common.Items.ISource, fwId);
                        break;
                    }
                    else if (obj is JALBERIO.Common.Objects.INativeObject)
                    {
                        JALBERIO.Common.Objects.INativeObject nObj = obj as JALBERIO.Common.Objects.INativeObject;
                        // A native object with another FwID is passed over and the next sibling
                        // target is tried.
                        if (nObj.FwID != fwId)
                            continue;
                        else
                        {
                            result = nObj;
                            break;
                        }
                    }
                }
                else if (trg is JALBERIO.Common.Items.ISource)
                {
                    // Any other target that is itself a source is followed the same way, ending
                    // the sibling loop with the deeper result.
                    result = this.NavigateTargetsToObject(trg as JALBERIO.Common.Items.ISource, fwId);
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// Collect Events and fill in the the ControlDisplayApplication
        /// </summary>
        private void AddEvents(IEnumerable<JALBERIO.Common.Events.IEvent> evCollection, DisplayControlApplication ctrApp)
        {
            // A null collection leaves the control application's events unset, which AddTrends
            // checks through ctrApp.Events.
            if (evCollection != null)
            {
                List<JALBERIO.Common.Events.ILogicEvent> eventsList1 = new List<JALBERIO.Common.Events.ILogicEvent>();
                List<JALBERIO.Common.Events.ILogicEvent> eventsList2 = new List<JALBERIO.Common.Events.ILogicEvent>();

                // The foreach casts every element of the collection to ILogicEvent.
                foreach (JALBERIO.Common.Events.ILogicEvent ev in evCollection)
                {
                    switch (ev.Type)
                    {
                        case JALBERIO.Common.Events.eEventType.File:
                        case JALBERIO.Common.Events.eEventType.Logic_event:
                            LogicEvent le1 = new LogicEvent(ev);
                            // SendUI picks the list: events sent to the UI go into the first list
                            // passed to SetEvents, the rest into the second.
                            if (ev.SendUI)
                            {
                                eventsList1.Add(le1);
                            }
                            else
                            {
                                eventsList2.Add(le1);
                            }
                            break;
                        // Macro, system, time and trend system events are left out of the display
                        // events here.
                        case JALBERIO.Common.Events.eEventType.Macro:
                            break;
                        case JALBERIO.Common.Events.eEventType.System_event:
                            break;
                        case JALBERIO.Common.Events.eEventType.Time_event:
                            break;
                        case JALBERIO.Common.Events.eEventType.Trend_system_event:
                            break;
                    }

                }
                // Both lists are set, even when empty, as long as a collection was given.
                ctrApp.SetEvents(eventsList1, eventsList2);
            }
        }

        /// <summary>
        /// Fills the trend in the ChangeSet
        /// </summary>
        private void AddTrends(IEnumerable<JALBERIO.Common.Trends.ITrend> trCollection, JALBERIO.Common.Events.ILogicEvent trendEvent, DisplayControlApplication ctrApp)
        {
            if (trCollection != null)
            {
                // Trends are copied into a new list in their original order; a null collection
                // leaves trends unset.
                List<JALBERIO.Common.Trends.ITrend> trendsList1 = new List<JALBERIO.Common.Trends.ITrend>();
                foreach (JALBERIO.Common.Trends.ITrend tr in trCollection)
                {
                    trendsList1.Add(tr);
                }
                ctrApp.SetTrends(trendsList1);
            }

            if (trendEvent != null)
            {
                // The trend event is added to the existing event list by casting it back to
                // WritableList, or becomes the sole entry of a new first list when Events is null.
                if (ctrApp.Events != null)
                {
                    ((WritableList<JALBERIO.Common.Events.ILogicEvent>)ctrApp.Events).Add(trendEvent);
                }
                else
                {
                    List<JALBERIO.Common.Events.ILogicEvent> trendsList2 = new List<JALBERIO.Common.Events.ILogicEvent>();
                    trendsList2.Add(trendEvent);
                    ctrApp.SetEvents(trendsList2, null);
                }
            }
        }

        /// <summary>
        /// Adds the Resources and Services of the master app
        /// </summary>
        private void AddServices(JALBERIO.Common.Application.IApplication app, DisplayControlApplication ctrApp)
        {
            //My only concern is that this must be from D1.
            if (_isGeneratedFromMaster)
            {
                // The address book is set only when present, while resources and services are
                // passed on as they are, null or not.
                if (app.AddressBook != null)
                {
                    ctrApp.SetAddressBook(app.AddressBook);
                }

                ctrApp.SetResources(app.Resources);
                ctrApp.SetServices(app.Services);
            }
        }

        /// <summary>
        /// Fill the lists with the items from networkprofile
        /// </summary>
        private void AddNetworkprofile(JALBERIO.Common.Network.INetworkProfile profile, DisplayControlApplication ctrApp)
        {
            // All five lists start empty so that a slave build, or a missing profile, still hands
            // empty lists to the control application.
            List<JALBERIO.Common.Items.IApplicationItem> permanentsList1 = new List<JALBERIO.Common.Items.IApplicationItem>();
            List<JALBERIO.Common.Items.IApplicationItem> volatilesList1 = new List<JALBERIO.Common.Items.IApplicationItem>();

            List<JALBERIO.Common.Items.IApplicationItem> eventSchedulers = new List<JALBERIO.Common.Items.IApplicationItem>();
            List<JALBERIO.Common.Items.IApplicationItem> weekSchedulers = new List<JALBERIO.Common.Items.IApplicationItem>();
            List<JALBERIO.Common.Items.IApplicationItem> onOffSchedulers = new List<JALBERIO.Common.Items.IApplicationItem>();

            // Network profile items are used only in master mode with a profile; otherwise nothing
            // from the profile is read.
            if (profile != null && _isGeneratedFromMaster)//build display control application for the master => use the network profile
            {
                foreach (JALBERIO.Common.Items.IApplicationItem applItem in profile.PermanentItems)
                {
                    int nid = applItem.Type.NumericID;
                    // Every permanent item of the master's network profile is made writable before
                    // it is sorted.
                    applItem.ReadOnly = false;
                    JALBERIO.Common.Types.eSchedulerType sType = applItem.Type.TypeInfo.SchedulerType;

                    // Sorting by scheduler type: plain items go to permanents, Calendar to the
                    // event scheduler list, both week occupancy kinds to week, both on/off kinds
                    // to on/off; any other type is dropped.
                    if (sType == JALBERIO.Common.Types.eSchedulerType.NoScheduler)
                    {
                        permanentsList1.Add(applItem);
                    }
                    else if (applItem.Type.TypeInfo.SchedulerType == JALBERIO.Common.Types.eSchedulerType.Calendar)// calendar scheduler
                    {
                        eventSchedulers.Add(applItem);
                    }
                    else if (sType == JALBERIO.Common.Types.eSchedulerType.WeekOccupancy || sType == JALBERIO.Common.Types.eSchedulerType.WeekOccupancyAlternate) // week scheduler
                    {
                        weekSchedulers.Add(applItem);
                    }
                    else if (sType == JALBERIO.Common.Types.eSchedulerType.OnOff || sType == JALBERIO.Common.Types.eSchedulerType.OnOffAlternate) // onoff scheduler
                    {
                        onOffSchedulers.Add(applItem);
                    }
                }

                ctrApp.SetPermanents(permanentsList1);
                // Argument order is on/off, week, then calendar.
                ctrApp.SetSchedulers(onOffSchedulers, weekSchedulers, eventSchedulers);

                foreach (JALBERIO.Common.Items.IApplicationItem applItem2 in profile.VolatilesItems)
                {
                    // Volatile outputs become read-only and every other direction writable; all
                    // volatiles are kept.
                    applItem2.ReadOnly = (applItem2.Direction == JALBERIO.Common.Items.eDirection.Output);
                    volatilesList1.Add(applItem2);
                }
                ctrApp.SetVolatiles(volatilesList1);
            }

            else//fill profiles for the slave should fill from device
            {
                ctrApp.SetPermanents(permanentsList1);
                ctrApp.SetVolatiles(volatilesList1);
                ctrApp.SetSchedulers(onOffSchedulers, weekSchedulers, eventSchedulers);
            }
        }

        /// <summary>
        /// Determines the D1 and populates the DisplayControlApplication
        /// </summary>
        private void LoadDeviceApplication(JALBERIO.Common.Application.IDeviceApplications devApps, DisplayControlApplication ctrApp)
        {
            // The first device application is taken as the main one, regardless of which device
            // Build was called for.
            _mainDeviceApplication = devApps[0];
            _devApplications = devApps;
        }

        void AddDeviceItems(DisplayControlApplication ctrApp)
        {

            List<JALBERIO.Common.Application.Display.IDisplayDeviceApplication> devapps = new List<JALBERIO.Common.Application.Display.IDisplayDeviceApplication>();

            //generate display control application from the current device application

            DisplayDeviceApplication deviceApp = new DisplayDeviceApplication(_currentDeviceApplication, true, _isGeneratedFromMaster);
            // The current device application is always added first and flagged as master, which is
            // why entry 0 is treated as the keeper in CheckCalendarScheduler.
            devapps.Add(deviceApp);

            if (_isGeneratedFromMaster)
            {
                foreach (JALBERIO.Common.Application.IDeviceApplication devApp in _devApplications)
                {
                    // Reference comparison with the first device application; every other device
                    // is added as a non-master entry, in list order.
                    if (devApp != _mainDeviceApplication)
                    {
                        DisplayDeviceApplication devAppDisplay = new DisplayDeviceApplication(devApp, false, _isGeneratedFromMaster);
                        devapps.Add(devAppDisplay as JALBERIO.Common.Application.Display.IDisplayDeviceApplication);
                    }
                }
            }
            ctrApp.SetDeviceApplications(devapps);


        }
    }
}
