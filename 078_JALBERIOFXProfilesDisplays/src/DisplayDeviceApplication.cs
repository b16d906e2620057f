/*
 * Builds one device's display view: its permanent and volatile items, its scheduler items sorted
 * by kind, its visible object outputs and its top-level app objects. The constructor fills the
 * lists once, through the master or slave loader, and the properties hand out the same
 * WritableList instances typed as read-only lists, which DisplayControlApplicationBuilder casts
 * back to clear or trim calendar schedulers. Both loaders write ReadOnly flags on the items taken
 * from the device profile and route permanent items through _addCp for sorting.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace JALBERIO.FX.Profiles.Displays
{
    [Serializable]
    public class DisplayDeviceApplication : JALBERIO.Common.Application.Display.IDisplayDeviceApplication
    {
        /// <summary>
        /// Items with no scheduler type, filled by _addCp.
        /// </summary>
        private WritableList<JALBERIO.Common.Items.IDeviceItem> _permanents;
        private WritableList<JALBERIO.Common.Items.IDeviceItem> _volatiles;
        private WritableList<JALBERIO.Common.Items.IDeviceItem> _onOffSchedulers;
        private WritableList<JALBERIO.Common.Items.IDeviceItem> _weekSchedulers;
        /// <summary>
        /// Calendar-type parametric items; the builder may clear or trim this list after
        /// construction.
        /// </summary>
        private WritableList<JALBERIO.Common.Items.IDeviceItem> _calendarSchedulers;

        /// <summary>
        /// Visible object outputs; created inside whichever loader runs, so it is set after
        /// construction, possibly empty.
        /// </summary>
        private WritableList<JALBERIO.Common.Items.IObjectItem> _objItems;
        /// <summary>
        /// Top-level app objects of the device, copied in the constructor; macro objects are kept
        /// whole, not flattened.
        /// </summary>
        private WritableList<JALBERIO.Common.Objects.IAppObject> _objects;
        
        private bool _isMaster;
        private JALBERIO.Common.Devices.IDevice _device;
        private string _key;

        /// <summary>
        /// Constructor of the DeviceApplication
        /// </summary>
        /// <param name="devApp">The current device application</param>
        internal DisplayDeviceApplication(JALBERIO.Common.Application.IDeviceApplication devApp, bool isMaster, bool isGeneratedFromMaster)
        {
            
            _permanents = new WritableList<JALBERIO.Common.Items.IDeviceItem>();
            _volatiles = new WritableList<JALBERIO.Common.Items.IDeviceItem>();
            _onOffSchedulers = new WritableList<JALBERIO.Common.Items.IDeviceItem>();
            _weekSchedulers = new WritableList<JALBERIO.Common.Items.IDeviceItem>();
            _calendarSchedulers = new WritableList<JALBERIO.Common.Items.IDeviceItem>();

            _objects = new WritableList<JALBERIO.Common.Objects.IAppObject>();
            _isMaster = isMaster;
            _device = devApp.Device;

            _key = devApp.Key;
                        
            // Master mode filters more strictly: only input volatiles, only parametric permanents,
            // and object outputs only for the master entry.
            if (isGeneratedFromMaster == true)
            {
                LoadFromMaster(devApp, isMaster);
            }
            else
            {
                LoadFromSlave(devApp, isMaster);
            }
                      
            //DEFECT 24240 even non-master have AppObjects
            if (devApp.AppObjects != null)
            {
                // App objects are copied in both modes, unlike object outputs, which master mode
                // collects only for the master entry.
                foreach (JALBERIO.Common.Objects.IAppObject obj in devApp.AppObjects)
                {
                    _objects.Add(obj);
                }
            }

        }

        #region IDeviceApplication Members

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IDeviceItem> PermanentItems
        {
            get { return _permanents; }

        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IDeviceItem> VolatileItems
        {
            get { return _volatiles; }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IObjectItem> ObjectItems
        {
            get { return _objItems; }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IDeviceItem> OnOffSchedulers
        {
            get { return _onOffSchedulers; }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IDeviceItem> WeekSchedulers
        {
            get { return _weekSchedulers; }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IDeviceItem> CalendarSchedulers
        {
            // Returns the live list, so the builder's cast to WritableList and its Clear or
            // RemoveAt act on this entry's own calendars.
            get { return _calendarSchedulers; }
        }

        public bool IsMasterOrStandAloneApplication
        {
            get { return _isMaster; }
        }

        public JALBERIO.Common.Devices.IDevice Device
        {
            get { return _device; }
        }

        internal string Key
        {
            get { return _key; }
        }

        #endregion


        #region IDisplayDeviceApplication Members
        internal System.Collections.Generic.IEnumerable<JALBERIO.Common.Objects.IAppObject> Objects
        {
            get { return _objects; }
        }

        internal System.Collections.Generic.IEnumerable<JALBERIO.Common.Items.IApplicationItem> GetApplicationItems(ItemCategory type)
        {
            // Maps a category to one backing list and copies it into a new list, so changing the
            // result leaves this entry's lists alone; any other category gives an empty list.
            System.Collections.IEnumerable source = null;
            switch (type)
            {
                case ItemCategory.DeviceVolatileInput:
                    source = _volatiles;
                    break;
                case ItemCategory.DevicePermanentInput:
                    source = _permanents;
                    break;
                case ItemCategory.ObjectOutput:
                    source = _objItems;
                    break;
            }

            List<JALBERIO.Common.Items.IApplicationItem> result = new List<JALBERIO.Common.Items.IApplicationItem>();
            if (source != null)
            {
                foreach (JALBERIO.Common.Items.IApplicationItem i in source)
                {
                    result.Add(i);
                }
            }

            return result;
        }

        #endregion

        void LoadFromSlave(JALBERIO.Common.Application.IDeviceApplication devApp, bool isMaster)
        {
            // A missing profile leaves permanents, volatiles and schedulers empty, yet object
            // outputs are still collected.
            JALBERIO.Common.Application.IProfile<JALBERIO.Common.Items.IDeviceItem> profile = devApp.Profile;

            if (profile != null)
            {
                //VOLATILES              
                if (profile.VolatilesItems != null)
                {
                    foreach (JALBERIO.Common.Items.IDeviceItem item in profile.VolatilesItems)
                    {
                        // Every volatile is made read-only; it is kept only if its source is a
                        // device item, so volatiles without such a source are dropped.
                        item.ReadOnly = true;
                        JALBERIO.Common.Items.ISource source = (item as JALBERIO.Common.Items.ITarget).Source;
                        if (source != null && source is JALBERIO.Common.Items.IDeviceItem)
                        {
                            _volatiles.Add(item);
                        }
                    }
                }

                //PERMANENTS
                if (profile.PermanentItems != null)
                {
                    foreach (JALBERIO.Common.Items.IDeviceItem permItem in profile.PermanentItems)
                    {
                        // Only parametric permanents stay writable. Example: a non-parametric item
                        // with no scheduler type is read-only but still listed, while a
                        // non-parametric scheduler item is dropped by _addCp.
                        permItem.ReadOnly = !(permItem.ItemCategory == JALBERIO.Common.Items.eItemCategory.ParametricPermanent);
                        _addCp(permItem);
                    }
                }
            }

            _objItems = new WritableList<JALBERIO.Common.Items.IObjectItem>();
            addObjectOutputs(devApp.AppObjects);
        }

        void LoadFromMaster(JALBERIO.Common.Application.IDeviceApplication devApp, bool isMainApp)
        {
            JALBERIO.Common.Application.IProfile<JALBERIO.Common.Items.IDeviceItem> profile = devApp.Profile;
            System.Collections.Generic.IEnumerable<JALBERIO.Common.Objects.IAppObject> objects = devApp.AppObjects;

            if (profile != null)
            {
                //VOLATILES
                if (profile.VolatilesItems != null)
                {
                    foreach (JALBERIO.Common.Items.IDeviceItem item in profile.VolatilesItems)
                    {
                        // Master volatiles are read-only too; on top of the device-item source
                        // check they must be inputs.
                        item.ReadOnly = true;
                        JALBERIO.Common.Items.ISource source = (item as JALBERIO.Common.Items.ITarget).Source;
                        var targets = (item as JALBERIO.Common.Items.ISource).Targets;
                        //this condition removes items not connected from the client
                        //however, this might have some side effect on certain devices not having source or targets
                        if (item.Direction == JALBERIO.Common.Items.eDirection.Input && source != null && source is JALBERIO.Common.Items.IDeviceItem)
                        {
                            _volatiles.Add(item);
                        }
                    }
                }

                //PERMANENTS
                if (profile.PermanentItems != null)
                {
                    foreach (JALBERIO.Common.Items.IDeviceItem perm in profile.PermanentItems)
                    {
                        // Master permanents are writable, and unlike the slave path only
                        // parametric ones reach _addCp.
                        perm.ReadOnly = false;
                        if (perm.ItemCategory == JALBERIO.Common.Items.eItemCategory.ParametricPermanent)// any cp category but not change points
                        {
                            _addCp(perm);
                        }
                    }
                }
            }
            
            _objItems = new WritableList<JALBERIO.Common.Items.IObjectItem>();
            // Object outputs are collected only for the master entry; the other device entries
            // built in master mode keep an empty list.
            if (isMainApp)
            {
                addObjectOutputs(objects);
            }
        }

        void _addCp(JALBERIO.Common.Items.IDeviceItem cp)
        {
            // Items without a scheduler type are plain permanents whatever their category;
            // scheduler items are sorted only if parametric. Example: a parametric item of type
            // WeekOccupancyAlternate lands in the week list, and a scheduler type outside the six
            // handled ones is dropped.
            int triggerNumID = cp.Type.NumericID;
            JALBERIO.Common.Types.eSchedulerType sType = cp.Type.TypeInfo.SchedulerType;
            if (sType == JALBERIO.Common.Types.eSchedulerType.NoScheduler)
            {
                _permanents.Add(cp);
            }
            else
            {
                if (cp.ItemCategory == JALBERIO.Common.Items.eItemCategory.ParametricPermanent)//not Change Points
                {
                    if (sType == JALBERIO.Common.Types.eSchedulerType.Calendar)//Calendar scheduler event
                    {
                        _calendarSchedulers.Add(cp);
                    }
                    else if (sType == JALBERIO.Common.Types.eSchedulerType.WeekOccupancy || sType == JALBERIO.Common.Types.eSchedulerType.WeekOccupancyAlternate)
                    {
                        _weekSchedulers.Add(cp);
                    }
                    else if (sType == JALBERIO.Common.Types.eSchedulerType.OnOff || sType == JALBERIO.Common.Types.eSchedulerType.OnOffAlternate)
                    {
                        _onOffSchedulers.Add(cp);
                    }
                }
            }
        }

        void addObjectOutputs(System.Collections.Generic.IEnumerable<JALBERIO.Common.Objects.IAppObject> objects)
        {
            // Null input returns quietly; the recursion into macro objects can reach this too.
            if (objects == null) return;

            foreach (JALBERIO.Common.Objects.IAppObject obj in objects)
            {
                // Macro objects contribute no outputs of their own; their nested objects are
                // searched recursively, to any depth.
                if (obj is JALBERIO.Common.Objects.IMacroObject)
                {
                    addObjectOutputs((obj as JALBERIO.Common.Objects.IMacroObject).AppObjects);
                }
                else
                {
                    foreach (JALBERIO.Common.Items.IOutput output in obj.Outputs)
                    {
                        //Defect 20935 - hide all the objectoutputs which are not visible by the gui
                        if ((output as JALBERIO.Common.Items.IInternalItem).IsUIVisible == true)
                        {
                            // A visible output is made read-only unless IsUIWritable is set on it.
                            output.ReadOnly = !(output as JALBERIO.Common.Items.IInternalItem).IsUIWritable;
                            //read-only items shouldn't be filtered here!
                            _objItems.Add(output);
                        }
                    }
                }
            }
        }
    }
}
