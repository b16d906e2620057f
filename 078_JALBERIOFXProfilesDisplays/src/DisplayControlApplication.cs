/*
 * Holds the application data of one display control unit (permanent and volatile items, per-device
 * applications, three scheduler lists, events, trends, services, hardware resources and an address
 * book) and turns string keys into items. An instance is built from a name and then filled by the
 * internal Set methods, each of which replaces one list with a new WritableList. Lookups,
 * ContainsItem and Clone read these lists, so the setters must run first. GetItemFromKey sends a
 * key by its prefix to one of three searches, each of which walks lists in a fixed order, may
 * descend into struct fields, and returns the first match or null. GetAssemblyName turns the
 * container key of an object item into a dotted path of user names by walking nested macro
 * objects.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Utilities.Cloning;

using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.Common.Events;
using JALBERIO.Common.Services;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Resources;
using JALBERIO.Common.AddressBook;

namespace JALBERIO.FX.Profiles.Displays
{
    using JALBERIO.Utilities.Collections.Generics;
    using JALBERIO.Common.Items;

    /// <summary>
    /// Adds mutators to ReadOnlyList by working directly on the inherited m_innerList. The owning
    /// class can then edit lists that it hands out typed only as IReadOnlyList.
    /// </summary>
    [Serializable]
    class WritableList<T> : ReadOnlyList<T>
    {
        public WritableList()
            : base()
        { }

        public WritableList(IEnumerable<T> innerList)
            : base(innerList)
        { }

        public void Add(T item)
        {
            m_innerList.Add(item);
        }

        public void Clear()
        {
            m_innerList.Clear();
        }

        public void Remove(T item)
        {
            m_innerList.Remove(item);
        }

        public void RemoveAt(int index)
        {
            m_innerList.RemoveAt(index);
        }
    }

    /// <summary>
    /// Conteneur de la liste des elements applicatif d'un controlleur execution dans du.
    /// </summary>
    [Serializable]
    public class DisplayControlApplication : IDisplayControlApplication, ICloneable
    {
        /// <summary>
        /// Controller-level items. SearchApplicationItem and _getItemFromOldKey search the
        /// volatiles first and then the permanents, and both descend into struct fields.
        /// </summary>
        private WritableList<IApplicationItem> _permanents;
        private WritableList<IApplicationItem> _volatiles;
        /// <summary>
        /// Per-device applications. The code below casts each entry to DisplayDeviceApplication, so
        /// the entries must be of that class.
        /// </summary>
        private WritableList<IDisplayDeviceApplication> _devApplications;

        /// <summary>
        /// The scheduler lists are matched only on an item's own key and are never searched through
        /// fields.
        /// </summary>
        private WritableList<IApplicationItem> _onOffSchedulers;
        private WritableList<IApplicationItem> _weekSchedulers;
        private WritableList<IApplicationItem> _calendarSchedulers;

        /// <summary>
        /// GetEventFromKey searches _events. _eventsNotUI is only stored and exposed through
        /// EventsNotUI.
        /// </summary>
        private WritableList<ILogicEvent> _events;
        private WritableList<ILogicEvent> _eventsNotUI;

        private WritableList<ITrend> _trends;

        private WritableList<IService> _services;
        private WritableList<IHWResource> _resources;

        private IAddressBook _addressBook;

        private string _name;
        private bool _isGeneratedFromMaster;

        /// <summary>
        /// Leaves every list and the address book null. The Set methods must fill them before any
        /// lookup, ContainsItem or Clone call, because those read the lists without checking them.
        /// </summary>
        internal DisplayControlApplication(string name, bool IsGeneratedFromMaster)
        {
            _name = name;
            _isGeneratedFromMaster = IsGeneratedFromMaster;
        }

        /// <summary>
        /// Copy used by Clone. It deep-clones the lists it copies through their
        /// Clone(eCloningMode.Deep) method, which throws if the source list has not been set.
        /// </summary>
        internal DisplayControlApplication(DisplayControlApplication ctrlAppl)
        {
            _permanents = (WritableList<IApplicationItem>)ctrlAppl._permanents.Clone(eCloningMode.Deep);
            _volatiles = (WritableList<IApplicationItem>)ctrlAppl._volatiles.Clone(eCloningMode.Deep);

            _onOffSchedulers = (WritableList<IApplicationItem>)ctrlAppl._onOffSchedulers.Clone(eCloningMode.Deep);
            _weekSchedulers = (WritableList<IApplicationItem>)ctrlAppl._weekSchedulers.Clone(eCloningMode.Deep);
            _calendarSchedulers = (WritableList<IApplicationItem>)ctrlAppl._calendarSchedulers.Clone(eCloningMode.Deep);

            _events = (WritableList<ILogicEvent>)ctrlAppl._events.Clone(eCloningMode.Deep);

            _trends = (WritableList<ITrend>)ctrlAppl._trends.Clone(eCloningMode.Deep);

            _services = (WritableList<IService>)ctrlAppl._services.Clone(eCloningMode.Deep);
            _resources = (WritableList<IHWResource>)ctrlAppl._resources.Clone(eCloningMode.Deep);

            // Only the reference is assigned, so the clone and the source point to the same
            // address book object.
            _addressBook = (IAddressBook)ctrlAppl._addressBook;

            _name = ctrlAppl._name;
            _isGeneratedFromMaster = ctrlAppl._isGeneratedFromMaster;
        }

        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Returns the result of Find on _events matched by EventKey. It returns null while
        /// SetEvents has not been called.
        /// </summary>
        public ILogicEvent GetEventFromKey(string key)
        {
            ILogicEvent logicEvent = null;

            if (_events != null)
                logicEvent = _events.Find((ILogicEvent evt) => evt.EventKey == key);

            return logicEvent;
        }

        /// <summary>
        /// Works like GetEventFromKey, but on _trends and matched by Key. It returns null when
        /// SetTrends has not run.
        /// </summary>
        public ITrend GetTrendFromKey(string key)
        {
            ITrend trend = null;

            if (_trends != null)
                trend = _trends.Find((ITrend tr) => tr.Key == key);

            return trend;
        }

        /// <summary>
        /// Sends the key by its prefix, tested in this order: "P" goes to the controller lists, "D"
        /// goes to the device applications, and "Obj" goes to template objects. Any other prefix,
        /// including a bare "O", gives null. A null key throws on StartsWith.
        /// </summary>
        public IApplicationItem GetItemFromKey(string key)
        {
            IApplicationItem appItem = null;

            if (key.StartsWith("P"))
                appItem = SearchApplicationItem(key);
            else if (key.StartsWith("D"))
                appItem = SearchDeviceItem(key);
            else if (key.StartsWith("Obj"))
                appItem = SearchTemplateObjectItem(key);

            return appItem;
        }

        /// <summary>
        /// First picks a list for the category, then tests that list for the requested type. For
        /// example, VolatileOutput with Numeric keeps only the volatiles whose Direction is Output
        /// and asks _containsItemType whether any of them, or any nested field, has a type class
        /// named "NumericType".
        /// </summary>
        public bool ContainsItem(ItemCategory cat, ItemType type)
        {
            IReadOnlyList<IApplicationItem> searchList = null;

            // PermanentInput uses the whole permanent list with no direction filter. The Device*
            // and ObjectOutput categories gather items from every device application through
            // _concatDeviceItems.
            switch (cat)
            {
                case ItemCategory.VolatileInput:
                    searchList = _volatiles.FindAll((IApplicationItem item) => item.Direction == eDirection.Input);
                    break;
                case ItemCategory.PermanentInput:
                    searchList = _permanents;
                    break;
                case ItemCategory.VolatileOutput:
                    searchList = _volatiles.FindAll((IApplicationItem item) => item.Direction == eDirection.Output);
                    break;
                case ItemCategory.DeviceVolatileInput:
                    searchList = _concatDeviceItems(ItemCategory.DeviceVolatileInput);
                    break;
                case ItemCategory.DevicePermanentInput:
                    searchList = _concatDeviceItems(ItemCategory.DevicePermanentInput);
                    break;
                case ItemCategory.ObjectOutput:
                    searchList = _concatDeviceItems(ItemCategory.ObjectOutput);
                    break;
            }

            bool res = false;
            // Any category not listed above leaves searchList null, and only the EnumAndNumeric
            // branch or a later Count call would touch it.
            switch (type)
            {
                case ItemType.Enum:
                    res = _containsItemType(searchList, "EnumType");
                    break;

                case ItemType.Numeric:
                    res = _containsItemType(searchList, "NumericType");
                    break;

                case ItemType.EnumAndNumeric:
                    // EnumAndNumeric skips the type test and is true as soon as the chosen list
                    // has at least one item.
                    res = searchList.Count > 0;
                    break;
            }

            return res;
        }

        public bool IsGeneratedFromMaster
        {
            get { return _isGeneratedFromMaster; }
        }

        /// <summary>
        /// These properties return the internal WritableList itself, typed as IReadOnlyList, so a
        /// property is null until its setter has run.
        /// </summary>
        public IReadOnlyList<IApplicationItem> PermanentItems
        {
            get { return _permanents; }
        }

        public IReadOnlyList<IApplicationItem> VolatileItems
        {
            get { return _volatiles; }
        }

        public IReadOnlyList<IDisplayDeviceApplication> DeviceApplications
        {
            get { return _devApplications; }
        }

        public IReadOnlyList<ILogicEvent> Events
        {
            get { return _events; }
        }

        public IReadOnlyList<ILogicEvent> EventsNotUI
        {
            get { return _eventsNotUI; }
        }

        public IReadOnlyList<IApplicationItem> OnOffSchedulers
        {
            get { return _onOffSchedulers; }
        }

        public IReadOnlyList<IApplicationItem> WeekSchedulers
        {
            get { return _weekSchedulers; }
        }

        public IReadOnlyList<IApplicationItem> CalendarSchedulers
        {
            get { return _calendarSchedulers; }
        }

        public IReadOnlyList<ITrend> Trends
        {
            get { return _trends; }
        }

        public IReadOnlyList<IService> Services
        {
            get { return _services; }
        }

        public IReadOnlyList<IHWResource> Resources
        {
            get { return _resources; }
        }

        public IAddressBook AddressBook
        {
            get { return _addressBook; }
        }

        /// <summary>
        /// Each setter replaces the whole list with a new WritableList built from the argument.
        /// Items added earlier are discarded, not merged.
        /// </summary>
        internal void SetServices(IReadOnlyList<IService> services)
        {
            _services = new WritableList<IService>(services);
        }

        internal void SetResources(IEnumerable<IHWResource> resources)
        {
            _resources = new WritableList<IHWResource>(resources);
        }

        internal void SetPermanents(IEnumerable<IApplicationItem> permanents)
        {
            _permanents = new WritableList<IApplicationItem>(permanents);
        }

        internal void SetVolatiles(IEnumerable<IApplicationItem> volatiles)
        {
            _volatiles = new WritableList<IApplicationItem>(volatiles);
        }

        internal void SetDeviceApplications(IEnumerable<IDisplayDeviceApplication> devApps)
        {
            _devApplications = new WritableList<IDisplayDeviceApplication>(devApps);
        }

        /// <summary>
        /// All three scheduler lists are replaced together, so a caller that wants to change one of
        /// them must pass the other two again.
        /// </summary>
        internal void SetSchedulers(IEnumerable<IApplicationItem> onOffSchedulers,
            IEnumerable<IApplicationItem> weekSchedulers, IEnumerable<IApplicationItem> calendarSchedulers)
        {
            _onOffSchedulers = new WritableList<IApplicationItem>(onOffSchedulers);
            _weekSchedulers = new WritableList<IApplicationItem>(weekSchedulers);
            _calendarSchedulers = new WritableList<IApplicationItem>(calendarSchedulers);
        }

        internal void SetEvents(IEnumerable<ILogicEvent> events, IEnumerable<ILogicEvent> eventsNotUI)
        {
            _events = new WritableList<ILogicEvent>(events);
            _eventsNotUI = new WritableList<ILogicEvent>(eventsNotUI);
        }

        internal void SetTrends(IEnumerable<ITrend> trends)
        {
            _trends = new WritableList<ITrend>(trends);
        }

        internal void SetAddressBook(IAddressBook book)
        {
            _addressBook = book;
        }

        /// <summary>
        /// Asks every device application for its items of the given category and appends them in
        /// device order. The result is a new ReadOnlyList. Categories other than the three handled
        /// ones give an empty list.
        /// </summary>
        private IReadOnlyList<IApplicationItem> _concatDeviceItems(ItemCategory itemCategory)
        {
            List<IApplicationItem> listItems = new List<IApplicationItem>();
            // The foreach casts each entry to DisplayDeviceApplication, so an entry of another
            // IDisplayDeviceApplication class throws InvalidCastException here.
            foreach (DisplayDeviceApplication devApp in _devApplications)
            {
                switch (itemCategory)
                {
                    case ItemCategory.DeviceVolatileInput:
                        listItems.AddRange(devApp.GetApplicationItems(ItemCategory.DeviceVolatileInput));
                        break;

                    case ItemCategory.DevicePermanentInput:
                        listItems.AddRange(devApp.GetApplicationItems(ItemCategory.DevicePermanentInput));
                        break;
                    case ItemCategory.ObjectOutput:
                        listItems.AddRange(devApp.GetApplicationItems(ItemCategory.ObjectOutput));
                        break;
                }
            }
            return new ReadOnlyList<IApplicationItem>(listItems);
        }

        /// <summary>
        /// Returns true if any item's type, or the type of any field nested at any depth in a
        /// struct item, has a runtime class name equal to type. The scan does not stop at the first
        /// hit, but the result is the same.
        /// </summary>
        private bool _containsItemType(IReadOnlyList<IApplicationItem> searchList, string type)
        {
            int nbItems = searchList.Count;

            bool ret = false;

            for (int i = 0; i < nbItems; i++)
            {
                IApplicationItem item = searchList[i];
                // The match is by the exact class name, not by type compatibility. A type whose
                // class is named NumericType matches "NumericType", while a subclass with another
                // name does not.
                if (item.Type.GetType().Name == type)
                {
                    ret = true;
                }
                else if (item.Type is IStructType && _hasItemTypeInFields((item as IStructItem).Fields, type))
                {
                    ret = true;
                }
            }

            return ret;
        }

        /// <summary>
        /// The recursive part of _containsItemType. It walks one level of fields and descends into
        /// every field whose type is a struct.
        /// </summary>
        private bool _hasItemTypeInFields(IFieldItems iFieldItems, string type)
        {
            bool ret = false;

            foreach(IFieldItem objItem in iFieldItems)
            {
                IApplicationItem item = objItem as IApplicationItem;
                if (item.Type.GetType().Name == type)
                {
                    ret = true;
                }
                else if (item.Type is IStructType && _hasItemTypeInFields((item as IStructItem).Fields, type))
                {
                    ret = true;
                }
            }

            return ret;
        }

        private string GetParameterReference(string key, IList<IParameter> parameters)
        {
            return null;
        }

        private string parseString(string key, int max, string delimiter)
        {
            string result;
            result = key;
            if (max == 0)
            {
                int idx = key.IndexOf(delimiter);
                if (idx >= 0)
                {
                    result = key.Substring(0, idx);
                }
            }
            else
            {
                int subIdx = key.IndexOf(delimiter, 0, max);
                if (subIdx >= 0)
                {
                    int nextIdx = key.IndexOf(delimiter, subIdx + 1);
                    if (nextIdx >= 0)
                    {
                        return key.Substring(subIdx + 1, nextIdx - subIdx - 1);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Search used for keys that contain a backslash. The lists are searched in this order:
        /// volatiles, then permanents (both also through their fields), then on/off, week and
        /// calendar schedulers (key only). It returns the first match or null.
        /// </summary>
        private IApplicationItem _getItemFromOldKey(string key)
        {
            IApplicationItem item = null;

            IApplicationItem searchItem;

            int nbItems = _volatiles.Count;
            int idx = 0;
            for (; idx < nbItems; idx++)
            {
                searchItem = _volatiles[idx];

                if (searchItem.Key == key)
                {
                    item = searchItem;
                    break;
                }
                else if (searchItem.Fields != null && searchItem.Fields.Count > 0)
                {
                    searchItem = searchInStructItemByOldKey(key, searchItem);
                    if (searchItem != null)
                    {
                        item = searchItem;
                        break;
                    }
                }
            }

            // A list is searched only if the previous loop ran to the end without a break, which
            // leaves idx equal to that list's count. A hit in any list therefore skips all the
            // later ones.
            if (idx == nbItems)
            {
                nbItems = _permanents.Count;
                idx = 0;

                for (; idx < nbItems; idx++)
                {
                    searchItem = _permanents[idx];

                    if (searchItem.Key == key)
                    {
                        item = searchItem;
                        break;
                    }
                    else if (searchItem.Fields != null && searchItem.Fields.Count > 0)
                    {
                        searchItem = searchInStructItemByOldKey(key, searchItem);
                        if (searchItem != null)
                        {
                            item = searchItem;
                            break;
                        }
                    }
                }
            }

            if (idx == nbItems)
            {
                nbItems = _onOffSchedulers.Count;
                idx = 0;

                for (; idx < nbItems; idx++)
                {
                    searchItem = _onOffSchedulers[idx];

                    if (searchItem.Key == key)
                    {
                        item = searchItem;
                        break;
                    }
                }
            }

            if (idx == nbItems)
            {
                nbItems = _weekSchedulers.Count;
                idx = 0;

                for (; idx < nbItems; idx++)
                {
                    searchItem = _weekSchedulers[idx];

                    if (searchItem.Key == key)
                    {
                        item = searchItem;
                        break;
                    }
                }
            }

            if (idx == nbItems)
            {
                nbItems = _calendarSchedulers.Count;
                idx = 0;

                for (; idx < nbItems; idx++)
                {
                    searchItem = _calendarSchedulers[idx];

                    if (searchItem.Key == key)
                    {
                        item = searchItem;
                        break;
                    }
                }
            }

            return item;
        }

        /// <summary>
        /// Checks the direct fields of item by key and hands any field that has Fields to
        /// searchInStructItem. It returns the first match in depth-first order, or null.
        /// </summary>
        private IApplicationItem searchInStructItemByOldKey(string key, IApplicationItem item)
        {
            IApplicationItem parentItem = null;

            foreach (IFieldItem fieldItem in item.Fields)
            {
                IApplicationItem appItem = fieldItem as IApplicationItem;

                if (appItem.Key == key)
                {
                    return appItem;
                }
                else if (appItem.Fields != null)
                {
                    parentItem = searchInStructItem(key, appItem);
                    if (parentItem != null)
                    {
                        return parentItem;
                    }
                }
            }

            return parentItem;
        }

        /// <summary>
        /// Depth-first search through nested fields that returns the first item whose key equals
        /// key. Only the item itself is skipped, so callers compare the top-level key on their own.
        /// </summary>
        private IApplicationItem searchInStructItem(string key, IApplicationItem item)
        {
            IApplicationItem parentItem = null;

            if (item.Fields != null)
            {
                // When the parent is an INetworkItem, its fields are read as INetworkItem.
                // Otherwise they are read as IApplicationItem. The recursion is the same in both
                // branches.
                if (item is INetworkItem)
                {
                    foreach (IFieldItem fieldItem in item.Fields)
                    {
                        INetworkItem itemNet = fieldItem as INetworkItem;

                        if (itemNet.Key == key)
                        {
                            return parentItem = itemNet;
                        }
                        else if (itemNet.Fields != null)
                        {
                            parentItem = searchInStructItem(key, itemNet);
                            if (parentItem != null)
                            {
                                return parentItem;
                            }
                        }
                    }
                }
                else
                {
                    foreach (IFieldItem fieldItem in item.Fields)
                    {
                        IApplicationItem itemNet = fieldItem as IApplicationItem;

                        if (itemNet.Key == key)
                        {
                            return parentItem = itemNet;
                        }
                        else if (itemNet.Fields != null)
                        {
                            parentItem = searchInStructItem(key, itemNet);
                            if (parentItem != null)
                            {
                                return parentItem;
                            }
                        }
                    }
                }
            }
            return parentItem;
        }

        /// <summary>
        /// Resolves a "P" key. A key with a backslash after the first character goes to
        /// _getItemFromOldKey. Otherwise the text before the first dot picks a top-level item, and
        /// the full key is then looked up inside that item's fields.
        /// </summary>
        private IApplicationItem SearchApplicationItem(string key)
        {
            int nbItems = 0;
            int idx = 0;
            IApplicationItem item = null;
            bool isStructPath = false;
            string searchKey = key;

            if (key.IndexOf('\\') > 0)
            {
                item = _getItemFromOldKey(key);
            }
            else
            {
                #region Get Node Index
                // For example, "P5.A" gives structIndex 2, searchKey "P5" and isStructPath true,
                // while "P5" keeps searchKey equal to the whole key. A dot at index 0 is not
                // treated as a path.
                int structIndex = key.IndexOf(".");

                if (structIndex > 0)
                {
                    searchKey = key.Substring(0, structIndex);
                    isStructPath = true;
                }
                #endregion

                INetworkItem itemNet = null;
                nbItems = _volatiles.Count;
                idx = 0;

                for (; idx < nbItems; idx++)
                {
                    // Every entry is read as INetworkItem, so the volatile and permanent lists are
                    // expected to hold network items.
                    itemNet = _volatiles[idx] as INetworkItem;

                    if (itemNet.Key == searchKey)
                    {
                        // For a dotted key, a matching top-level item counts only if its type is a
                        // struct. In that case its fields are searched with the full key, and the
                        // loop breaks even if nothing is found. A non-struct item with the same
                        // key is skipped and the scan goes on.
                        if (isStructPath)
                        {
                            if (itemNet.Type is IStructType)
                            {
                                item = seachItemInFields(itemNet, key);
                                break;
                            }
                            continue;
                        }
                        item = itemNet;
                        break;
                    }
                }

                // As in _getItemFromOldKey, a later list is searched only if the previous loop ran
                // to its end, that is, only when nothing was matched or broken on.
                if (idx == nbItems)
                {
                    nbItems = _permanents.Count;
                    idx = 0;

                    for (; idx < nbItems; idx++)
                    {
                        itemNet = _permanents[idx] as INetworkItem;

                        if (itemNet.Key == searchKey)
                        {
                            if (isStructPath)
                            {
                                if (itemNet.Type is IStructType)
                                {
                                    item = seachItemInFields(itemNet, key);
                                    break;
                                }
                                continue;
                            }
                            item = itemNet;
                            break;
                        }
                    }
                }

                if (idx == nbItems)
                {
                    nbItems = _onOffSchedulers.Count;
                    idx = 0;

                    for (; idx < nbItems; idx++)
                    {
                        itemNet = _onOffSchedulers[idx] as INetworkItem;

                        // Scheduler entries are compared with the full key, not searchKey, so a
                        // dotted key matches a scheduler only if its whole key is equal.
                        if (itemNet.Key == key)
                        {
                            item = itemNet;
                            break;
                        }
                    }
                }

                if (idx == nbItems)
                {
                    nbItems = _weekSchedulers.Count;
                    idx = 0;

                    for (; idx < nbItems; idx++)
                    {
                        itemNet = _weekSchedulers[idx] as INetworkItem;

                        if (itemNet.Key == key)
                        {
                            item = itemNet;
                            break;
                        }
                    }
                }

                if (idx == nbItems)
                {
                    nbItems = _calendarSchedulers.Count;
                    idx = 0;

                    for (; idx < nbItems; idx++)
                    {
                        itemNet = _calendarSchedulers[idx] as INetworkItem;

                        if (itemNet.Key == key)
                        {
                            item = itemNet;
                            break;
                        }
                    }
                }

                // Second try for a dotted key. If a loop broke on a struct item but
                // seachItemInFields found nothing, the last itemNet is searched again with
                // searchInStructItem, which also follows fields whose own type is not a struct.
                // Its result, possibly null, becomes the answer.
                if (idx < nbItems && structIndex > 0 && item == null)
                {
                    if (itemNet.Fields != null)
                    {
                        itemNet = searchInStructItem(key, itemNet) as INetworkItem;
                    }

                    item = itemNet;
                }
            }

            return item;
        }

        /// <summary>
        /// Depth-first search through fields, descending only into fields whose type is a struct.
        /// It returns the first field whose key equals key, or null.
        /// </summary>
        private IApplicationItem seachItemInFields(IApplicationItem appItem, string key)
        {
            IApplicationItem item = null;

            foreach (IFieldItem fieldItem in appItem.Fields)
            {
                IApplicationItem searchAppItem = fieldItem as IApplicationItem;

                if (searchAppItem.Key == key)
                {
                    item = searchAppItem;
                    break;
                }
                else if (searchAppItem.Type is IStructType)
                {
                    item = seachItemInFields(searchAppItem, key);
                    if (item != null)
                        break;
                }
            }

            return item;
        }

        /// <summary>
        /// Resolves a "D" key one device application at a time. In each device it checks volatile
        /// items, then permanent items (both also through their fields), then the three scheduler
        /// lists by key only, then object items through their fields. It stops at the first device
        /// that yields a match.
        /// </summary>
        private IApplicationItem SearchDeviceItem(string key)
        {
            IApplicationItem appItem = null;

            foreach (IDisplayDeviceApplication devAppBase in _devApplications)
            {
                DisplayDeviceApplication devApp = devAppBase as DisplayDeviceApplication;

                foreach (IDeviceItem devItem in devApp.VolatileItems)
                {
                    if (devItem.Key == key)
                    {
                        appItem = devItem;
                        break;
                    }
                    else
                    {
                        // appItem is overwritten on every pass, so a miss leaves it null when the
                        // loop ends, and the next list is then searched.
                        appItem = searchInStructItem(key, devItem);
                        if (appItem != null)
                            break;
                    }
                }

                if (appItem == null)
                {
                    foreach (IDeviceItem devItem in devApp.PermanentItems)
                    {
                        if (devItem.Key == key)
                        {
                            appItem = devItem;
                            break;
                        }
                        else
                        {
                            appItem = searchInStructItem(key, devItem);
                            if (appItem != null)
                                break;
                        }
                    }
                }

                if (appItem == null)
                {
                    foreach (IDeviceItem devItem in devApp.OnOffSchedulers)
                    {
                        if (devItem.Key == key)
                        {
                            appItem = devItem;
                            break;
                        }
                    }
                }

                if (appItem == null)
                {
                    foreach (IDeviceItem devItem in devApp.WeekSchedulers)
                    {
                        if (devItem.Key == key)
                        {
                            appItem = devItem;
                            break;
                        }
                    }
                }

                if (appItem == null)
                {
                    foreach (IDeviceItem devItem in devApp.CalendarSchedulers)
                    {
                        if (devItem.Key == key)
                        {
                            appItem = devItem;
                            break;
                        }
                    }
                }

                if(appItem == null)
                {
                    foreach (IObjectItem devItem in devApp.ObjectItems)
                    {
                        if (devItem.Key == key)
                        {
                            appItem = devItem;
                            break;
                        }
                        else
                        {
                            appItem = searchInStructItem(key, devItem);
                            if (appItem != null)
                                break;
                        }
                    }
                }

                // Ends the device loop at the first hit, so a key found in two devices resolves to
                // the one earlier in _devApplications.
                if (appItem != null)
                    break;
            }

            return appItem;
        }

        /// <summary>
        /// Resolves an "Obj" key. The text between index 4 and the first backslash is the software
        /// id of a non-macro object, compared case-insensitively, and the text starting five
        /// characters after the backslash is the key of one of that object's inputs or outputs.
        /// </summary>
        private IApplicationItem SearchTemplateObjectItem(string key)
        {
            IApplicationItem item = null;
            int indexKey = key.IndexOf("\\");
            // With a backslash at index 10, length is 6 and the id is characters 4 to 9. A key
            // with no backslash gives a negative length, and Substring throws.
            int length = indexKey - 4;
            string appObjSwid = key.Substring(4, length).ToLower();
            IAppObject appObject = null;
            // The inner break leaves only the inner loop. The outer loop goes on through later
            // devices, so a matching object in a later device replaces one found earlier.
            foreach (DisplayDeviceApplication devApp in _devApplications)
            {
                foreach (IAppObject appObj in devApp.Objects)
                {
                    if (!(appObj is IMacroObject) && appObj.SwID.ToLower() == appObjSwid)
                    {
                        appObject = appObj;
                        break;
                    }
                }
            }
            string objItemKey = key.Substring(indexKey + 5);

            if (appObject != null)
            {
                // A key containing "RIN" anywhere is looked up among the object's inputs, and the
                // item returned is the end of that input's source chain. Any other key returns the
                // output found by key directly.
                if (key.Contains("RIN"))
                {
                    item = NavigateSources((appObject.Inputs as IObjectItemList<IInput>).GetItemByKey(objItemKey) as ITarget);
                }
                else
                {
                    // Pas exactement l'idée recherchée mais je sais pas si qqch du genre est possible pour les outputs.
                    item = (appObject.Outputs as IObjectItemList<IOutput>).GetItemByKey(objItemKey);
                }
            }

            return item;
        }

        /// <summary>
        /// Follows Source links from an input target until it reaches a network item or an object
        /// item, and returns that item. It returns null if the target or a source is null, or if a
        /// source is neither of those kinds nor an ITarget.
        /// </summary>
        public static IApplicationItem NavigateSources(ITarget inputTarget)
        {
            IApplicationItem item = null;

            if (inputTarget != null)
            {
                if (inputTarget.Source != null)
                {
                    if (inputTarget.Source is INetworkItem || inputTarget.Source is IObjectItem)
                    {
                        item = inputTarget.Source as IApplicationItem;
                    }
                    else
                    {
                        inputTarget = inputTarget.Source as ITarget;
                        item = NavigateSources(inputTarget);
                    }
                }
            }
            return item;
        }

        /// <summary>
        /// Clone un controlleur d'affichage.
        /// </summary>
        /// <returns>Clone.</returns>
        public virtual object Clone()
        {
            // The clone is built by the copy constructor, so which fields are deep-cloned or
            // shared is decided there field by field.
            return new DisplayControlApplication(this);
        }

        /// <summary>
        /// Get for a device item (including object in a device) the corresponding name of the item in the assembly.
        /// </summary>
        /// <param name="devItem">Device item.</param>
        /// <returns>Name of the item in the assembly file.</returns>
        public string GetAssemblyName(IItem devItem)
        {
            // Only object items get a path. Every other item, or an object whose shortened
            // container key has no "/", gives an empty string.
            string assemblyBasePath = "";

            if (devItem is IObjectItem)
            {
                IObjectItem item = devItem as IObjectItem;
                IAppObject containerObj = item.ContainerObject;
                string parentObjKey = containerObj.Key;
                // Drops the last "/" segment of the container key, which must contain at least one
                // "/". For example, "A/B/C" becomes "A/B". Because that still contains "/", the
                // dotted path for "A/B" is looked up.
                string baseParentObjKey = parentObjKey.Substring(0, parentObjKey.LastIndexOf("/"));
                if (baseParentObjKey.Contains("/"))
                    assemblyBasePath = SearchInAssemblyObjectList(baseParentObjKey, null);
            }

            // A non-empty path gets a trailing dot so that the caller can append the item name.
            // For example, "U" becomes "U.".
            if (assemblyBasePath != "")
                assemblyBasePath += ".";

            return assemblyBasePath;
        }

        /// <summary>
        /// Returns (recursively for modular building blocks) a structure of area, sub-template and modular bulding block 
        /// separated by "." to identify in the Assembly the equivalent objectItem in the BACnet Objects.
        /// </summary>
        /// <param name="parentKey">Key of the parent Object to test, separated by "/" for each level field sub-template or modular object. </param>
        /// <param name="objects">Parent macro Object to explore.</param>
        /// <returns>Returns the corresponded format of the parent Object to explore in the BACnet Objects</returns>
        private string SearchInAssemblyObjectList(string parentKey, System.Collections.IEnumerable objects)
        {
            string assemblyObjBasePath = "";
            // Handles the first "/" segment and recurses on the rest. Tracing "A/B" with null
            // objects: the segments are ["A","B"] and the rest is "B". "A" picks the device whose
            // key is "A", and its Objects become the list to search. The recursive call on "B"
            // finds the object whose key ends in "/B" and returns its UserName, say "U". This
            // level then holds ".U" and strips the dot to give "U".
            string[] parentNames = parentKey.Split('/');
            string newParentKey;
            // When the key has more than one segment, the rest is everything after the first "/".
            // For a single segment it is empty, which ends the recursion.
            if (parentNames[0].Length < parentKey.Length)
            {
                newParentKey = parentKey.Substring(parentNames[0].Length + 1);
            }
            else
            {
                newParentKey = "";
            }

            if (objects == null)
            {
                // Use a key with Area or an integer for identifying equivalent in the same device.
                string devKey = parentNames[0];
                // The first level names a device, not an object, so no user name is added for it.
                // A device key with no match leaves devApp null, and reading Objects then throws.
                DisplayDeviceApplication devApp = _devApplications.Find((IDisplayDeviceApplication dApp) => (dApp as DisplayDeviceApplication).Key == devKey) as DisplayDeviceApplication;
                objects = devApp.Objects;
            }
            else
            {
                foreach (IAppObject appObj in objects)
                {
                    // Compares only the last "/" segment of each object's key with the current
                    // segment name.
                    string objKey = appObj.Key.Substring(appObj.Key.LastIndexOf("/") + 1);
                    if (objKey == parentNames[0]) // objects == obj.Name where obj.Key contain obj.Name
                    {
                        assemblyObjBasePath = appObj.UserName;
                        IMacroObject macroObj = appObj as IMacroObject;

                        // A plain object ends the descent, and objects stays on the current list.
                        // A macro object (a modular object or a subtemplate) supplies its child
                        // objects for the next level.
                        if (macroObj == null)
                        {
                            break;
                        }

                        objects = macroObj.AppObjects; // list of Objects in the macro Obj (modular obj or subtemplate).
                        break;
                    }
                }
            }

            // Appends the deeper part after a dot. If no object matched at this level, this
            // level's name stays empty and the result begins with a dot.
            if (newParentKey.Length > 0)
            {
                // Continue to navigate into modular obj or subtemplate.
                assemblyObjBasePath += "." + SearchInAssemblyObjectList(newParentKey, objects);
            }

            // Removes the leading dot left when this level contributed no name, as at the device
            // level.
            if (assemblyObjBasePath.StartsWith("."))
            {
                assemblyObjBasePath = assemblyObjBasePath.Substring(1);
            }

            return assemblyObjBasePath;
        }
    }
}
