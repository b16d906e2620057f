/*
 * Builds a key-indexed set of BACnet network items and UI events from a device application tree
 * and its network profile. The application constructor first walks the elements recursively and
 * records native objects whose terminals connect to network items. It then wraps every network
 * item, using a richer wrapper where an object record points at it, and finally keeps the events
 * whose keys match an item. These steps share the private list and dictionaries and must run in
 * that order. ConnectionParser resolves connection keys for this walk and for calendar checks.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Events;
using JALBERIO.Common.Types;
using JALBERIO.FX.Profiles.BACnet.Interfaces;


namespace JALBERIO.FX.Profiles.BACnet
{       
    internal class BACnetItemsSupplier : IBACnetItemsSupplier
    {
        #region Private variables

        /// <summary>
        /// Firmware IDs matched against obj.FwID.ToString() in _searchFXMappableObject; the three
        /// internal ones are also reachable from other classes in the assembly.
        /// </summary>
        private const string CLOCK_DATA_SET_OBJ_ID = "2401";
        private const string ANALOG_INPUT_OBJ_ID = "2000";
        private const string ANALOG_OUTPUT_OBJ_ID = "2001";
        private const string DAT_OUTPUT_OBJ_ID = "2002";
        private const string PAT_OUTPUT_OBJ_ID = "2009";
        private const string DAMP_PAT_OUTPUT_OBJ_ID = "2012";
        private const string DIGITAL_INPUT_OBJ_ID = "2003";
        private const string ON_OFF_OUTPUT_OBJ_ID = "2007";
		internal const string EXCEPTION_CALENDAR_OBJ = "1103";
		internal const string WEEKLY_OCC_SCHEDULER_OBJ = "1100";
		internal const string ON_OFF_TIME_SCHEDULER_OBJ = "1101";

        /// <summary>
        /// Key of DeviceApplications[0]; clock and scheduler objects are accepted only from the
        /// device application with this key. It stays empty with the profile-only constructor.
        /// </summary>
        private string _mainDeviceAppKey = string.Empty;
        /// <summary>
        /// All items by network item key; entries added in the first pass of _buildItems take
        /// precedence, because the generic pass skips keys already present.
        /// </summary>
        private Dictionary<string, IFXBACnetItem> _fxBACnetItms = new Dictionary<string, IFXBACnetItem>();
        /// <summary>
        /// Filled only by the application constructor, keyed by event key.
        /// </summary>
        private Dictionary<string, IFXBACnetItem> _fxBACnetEvents = new Dictionary<string, IFXBACnetItem>();
        private List<IFXObjectInfo> _fxObjsInfo = new List<IFXObjectInfo>();
        
        #endregion //Private variables

        #region CTR

        internal BACnetItemsSupplier(IApplication application)
        {
            // The first device application is treated as the main device.
            _mainDeviceAppKey = application.DeviceApplications[0].Key;
            INetworkProfile netProfile = application.NetworkProfile;
            IList<IEvent> events = application.DeviceApplications[0].Events;

            // Order matters: _buildItems reads _fxObjsInfo filled here, and _buildEvents looks
            // event keys up in _fxBACnetItms.
            _buildBACnetInfo(application.DeviceApplications[0], (IContainerElement)application);
            _buildItems(netProfile);
            _buildEvents(events);
        }

        /// <summary>
        /// Here _fxObjsInfo is still empty when _buildItems runs, so every item becomes a plain
        /// FXBACnetItem and no events are built.
        /// </summary>
        internal BACnetItemsSupplier(INetworkProfile netProfile)
        {
            _buildItems(netProfile);
        }
        #endregion //CTR

        #region Private methods

        /// <summary>
        /// Recursively walks a container, descending into macros and device applications, and
        /// passes each native object with its owning device application to _searchFXMappableObject.
        /// </summary>
        private void _buildBACnetInfo(IDeviceApplication currentDevApp, IContainerElement contElement)
        {
            IDeviceApplication currDeviceApp  = currentDevApp;
            foreach (IApplicationElement appElement in contElement.AppElements)
            {
                // A nested device application becomes the owner for its own objects and, because
                // currDeviceApp is not reset, for later siblings in this loop too.
                if (appElement is IDeviceApplication)
                {
                    currDeviceApp = (IDeviceApplication)appElement;
                    foreach (IAppObject currentObj in currDeviceApp.AppObjects)
                    {
                        // Inside a device application, anything that is not a macro is cast to
                        // INativeObject, which throws InvalidCastException for other object kinds.
                        if (currentObj is IMacroObject)
                        {
                            _buildBACnetInfo(currDeviceApp, (IContainerElement)currentObj);
                        }
                        else
                        {
                            _searchFXMappableObject(currDeviceApp, (INativeObject)currentObj);
                        }
                    }
                }
                else if (appElement is IMacroObject)
                {
                    _buildBACnetInfo(currDeviceApp, (IContainerElement)appElement);
                }
                else if (appElement is INativeObject)
                {
                    _searchFXMappableObject(currDeviceApp, (INativeObject)appElement);
                }
            }
        }

        /// <summary>
        /// Builds at most one object-info record per object, and only when the needed terminals
        /// resolve to non-empty network item keys; unknown IDs are ignored.
        /// </summary>
        private void _searchFXMappableObject(IDeviceApplication devApp, INativeObject obj)
        {
            FXObjectInfo fxObjInf = null;
            string itemKey = string.Empty;
            string itemKey2 = string.Empty;
            bool isFethDevApp = (devApp.Key == _mainDeviceAppKey);

            switch (obj.FwID.ToString())
            {
                case (CLOCK_DATA_SET_OBJ_ID):
				    if (isFethDevApp)
                    { 
                        itemKey = ConnectionParser.GetConnectedNetworkItemKey(obj, (int)FXForceUIMasterLogicItems.TIME_COMMAND, eDirection.Output);
                        itemKey2 = ConnectionParser.GetConnectedNetworkItemKey(obj, (int)FXForceUIMasterLogicItems.ALTERNATE_EVENT_STATE, eDirection.Output);
				    
                        // A clock object is kept if at least one of its two outputs is connected.
                        if ((itemKey != string.Empty) || (itemKey2 != string.Empty))
					    {
                            fxObjInf = new FXDTObjectInfo(obj, itemKey, itemKey2);
                        }
                    }
                    break;
                case (ANALOG_INPUT_OBJ_ID):
                    itemKey = ConnectionParser.GetConnectedNetworkItemKey(obj, (int)FXForceUIMasterLogicItems.ANALOG_INPUT_CMD, eDirection.Output);
                    if (itemKey != string.Empty)
                    {
                        fxObjInf = new FXAIObjectInfo(obj, itemKey);
                    }
                    break;
                // These four IDs share the same record type and output index.
                case (ANALOG_OUTPUT_OBJ_ID):
                case (DAT_OUTPUT_OBJ_ID):
                case (PAT_OUTPUT_OBJ_ID):
                case (DAMP_PAT_OUTPUT_OBJ_ID):
                    itemKey = ConnectionParser.GetConnectedNetworkItemKey(obj, (int)FXForceUIMasterLogicItems.ANALOG_OUTPUT_CMD, eDirection.Output);
                    if (itemKey != string.Empty)
                    {
                        fxObjInf = new FXAOObjectInfo(obj, itemKey);
                    }
                    break;
                case (DIGITAL_INPUT_OBJ_ID):
                    itemKey = ConnectionParser.GetConnectedNetworkItemKey(obj, (int)FXForceUIMasterLogicItems.DIGITAL_INPUT_CMD, eDirection.Output);
                    if (itemKey != string.Empty)
                    {
                        fxObjInf = new FXBIObjectInfo(obj, itemKey);
                    }
                    break;
                case (ON_OFF_OUTPUT_OBJ_ID):
                    itemKey = ConnectionParser.GetConnectedNetworkItemKey(obj, (int)FXForceUIMasterLogicItems.DIGITAL_INPUT_CMD, eDirection.Output);
                    if (itemKey != string.Empty)
                    {
                        fxObjInf = new FXBOObjectInfo(obj, itemKey);
                    }
                    break;
				case (EXCEPTION_CALENDAR_OBJ):
				case (WEEKLY_OCC_SCHEDULER_OBJ):
				case (ON_OFF_TIME_SCHEDULER_OBJ):
				    if (isFethDevApp)
                    { 
                        itemKey = ConnectionParser.GetConnectedNetworkItemKey(obj, (int)FXForceUIMasterLogicItems.ANALOG_INPUT_CMD, eDirection.Output);
                        // Schedulers need both the output and the input at the same item index
                        // connected.
                        itemKey2 = ConnectionParser.GetConnectedNetworkItemKey(obj, (int)FXForceUIMasterLogicItems.ANALOG_INPUT_CMD, eDirection.Input);
				    
				        if ((itemKey != string.Empty) && (itemKey2!=string.Empty))
					    {
					        fxObjInf = new FXSchedulersObjectInfo(obj, itemKey, itemKey2);
				        }
				    }   
					break;
			    }
            if (fxObjInf != null)
            {
                // For example, UserName "AHU1" and Name "Dev" give "AHU1 (Dev)".
                fxObjInf.ParentDeviceName = devApp.UserName + " (" + devApp.Name + ")";
                _fxObjsInfo.Add(fxObjInf);
            }
        }

        /// <summary>
        /// Two passes: first the items referenced by object records, then every remaining item. A
        /// struct item is not stored itself; its leaf fields are stored instead. Nothing is added
        /// when the profile is null.
        /// </summary>
        private void _buildItems(INetworkProfile netProfile)
        {
            if (netProfile != null)
            {
                string refOutKey;
                INetworkItem netItm;

                foreach (IFXObjectInfo fxObjInfo in _fxObjsInfo)
                {
                    refOutKey = fxObjInfo.RefOutputKey;
                    netItm = _getNetworkItem(netProfile, refOutKey);
                    if (netItm != null)
                    {
                        // If two records share a RefOutputKey, Dictionary.Add throws
                        // ArgumentException.
                        _fxBACnetItms.Add(refOutKey, new FXBACnetItemExt(netItm, fxObjInfo));
                    }
                    // Schedulers also register their input item and alternate-event item as plain
                    // wrappers.
                    if (fxObjInfo is IFXSchedulerObjectInfo)
                    {
                        netItm = _getNetworkItem(netProfile, fxObjInfo.RefInputKey);
						if (netItm != null)
                        {
							_fxBACnetItms.Add(fxObjInfo.RefInputKey, new FXBACnetItem(netItm));
						}
						netItm = _getNetworkItem(netProfile, ((IFXSchedulerObjectInfo)fxObjInfo).RefAlternateEventKey);
						if (netItm != null)
						{
							_fxBACnetItms.Add(((IFXSchedulerObjectInfo)fxObjInfo).RefAlternateEventKey, new FXBACnetItem(netItm));
                        }
                    }

                }

                foreach (INetworkItem netItem in netProfile.NetworkItems)
                {
                    // A key already present, including a struct key added in the first pass, is
                    // skipped entirely, so that struct's fields are not walked.
                    if (!_fxBACnetItms.ContainsKey(netItem.Key))
                    {
                        if (!(netItem.Type is IStructType))
                        {
                            _fxBACnetItms.Add(netItem.Key, new FXBACnetItem(netItem));
                        }
                        else
                        {
                            _buildFieldsItems(((IStructItem)netItem).Fields);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Keeps only events whose key names a built item and whose SendUI flag is set, and links
        /// each to that item.
        /// </summary>
        private void _buildEvents(IList<IEvent> events)
        {
            FXBACnetEvent fxBACnetEvent = null;
            foreach (IEvent evt in events)
            {
                if (_fxBACnetItms.ContainsKey(evt.EventKey))
                {
                    if (evt.SendUI == true)
                    {
                        // The cast throws if the event is not an ILogicEvent; a repeated event key
                        // makes Add throw.
                        fxBACnetEvent = new FXBACnetEvent((ILogicEvent)evt);
                        fxBACnetEvent.RelatedItem = _fxBACnetItms[evt.EventKey];
                        _fxBACnetEvents.Add(evt.EventKey, fxBACnetEvent);
                    }
                }
            }
        }

        /// <summary>
        /// Flattens nested struct fields into leaf items; field keys that are already stored are
        /// left unchanged.
        /// </summary>
        private void _buildFieldsItems(IFieldItems fields)
        {
            foreach (IFieldItem fieldItem in fields)
            {
                if (fieldItem.Type is IStructType)
                {
                    _buildFieldsItems(((IStructItem)fieldItem).Fields);
                    continue;
                }
               
                INetworkItem netItem = (INetworkItem)fieldItem;
                if (!_fxBACnetItms.ContainsKey(netItem.Key))
                {
                    _fxBACnetItms.Add(netItem.Key, new FXBACnetItem(netItem));
                }
            }
        }

        /// <summary>
        /// Depth-first search. Each top-level key is checked before descending into its struct
        /// fields, so the first match in profile order wins; the result is null if nothing matches.
        /// </summary>
        private INetworkItem _getNetworkItem(INetworkProfile netProfile, string key)
        {
            INetworkItem netItem = null;
            foreach (INetworkItem netItm in netProfile.NetworkItems)
            {
                if (netItm.Key == key)
                {
                    netItem = netItm;
                    break;
                }
                if (netItm.Type is IStructType)
                {
                    netItem = _getFieldItem(key, ((IStructItem)netItm).Fields);
                    if (netItem != null)
                    {
                        break;
                    }
                }
            }
            return netItem;
        }

        /// <summary>
        /// Same search as _getNetworkItem, applied to struct fields; every field is cast to
        /// INetworkItem.
        /// </summary>
        private INetworkItem _getFieldItem(string key, IFieldItems fields)
        {
            INetworkItem netItem = null;
            foreach (IFieldItem fieldItm in fields)
            {
                INetworkItem netItm = (INetworkItem)fieldItm;
                if (netItm.Key == key)
                {
                    netItem = netItm;
                    break;
                }
                if (netItm.Type is IStructType)
                {
                    netItem = _getFieldItem(key, ((IStructItem)netItm).Fields); 
                    if (netItem != null)
                    {
                        break;
                    }
                }
            }
            return netItem;
        }

        #endregion //Private methods

        #region Properties

        /// <summary>
        /// The setter replaces the list only; items and events built in the constructor are not
        /// rebuilt.
        /// </summary>
        internal List<IFXObjectInfo> FxObjectsInfo
        {
            get { return _fxObjsInfo; }
            set { _fxObjsInfo = value; }
        }

        #endregion //Properties

        #region IBACnetItemsSupplier implementation
        
        /// <summary>
        /// Returns the live dictionary, so changes made by callers affect this supplier.
        /// </summary>
        Dictionary<string, IFXBACnetItem> IBACnetItemsSupplier.FXBACnetItems
        {
            get { return _fxBACnetItms; }
        }

        Dictionary<string, IFXBACnetItem> IBACnetItemsSupplier.FXBACnetEvents
        {
            get { return _fxBACnetEvents; }
        }

        /// <summary>
        /// Linear search that returns the first record whose RefOutputKey equals itemKey, or null.
        /// </summary>
        IFXObjectInfo IBACnetItemsSupplier.GetFXObjectInfo(string itemKey)
        {
            foreach (IFXObjectInfo objInfo in _fxObjsInfo)
            {
                if (itemKey == objInfo.RefOutputKey)
                {
                    return objInfo;
                }
            }
            return null;
        }

		#endregion // IBACnetItemsSupplier implementation
    }

    /// <summary>
    /// Static helpers that follow an object's terminal connections to network item keys.
    /// </summary>
    internal class ConnectionParser
    {
	    internal static string GetConnectedNetworkItemKey(INativeObject natObj, int itmIndx, eDirection direction)
	    {
		    return GetConnectedNetworkItemKey(natObj, itmIndx, -1, direction);
	    }
	
	    /// <summary>
	    /// Picks the input or output at itmIndx and returns the key of the profile item it connects
	    /// to. When netfieldIndx is -1 the whole item's key is returned; for example, 2 returns the
	    /// key of Fields[2] of that struct item. Returns an empty string if there is no connection
	    /// or no terminal item.
	    /// </summary>
	    internal static string GetConnectedNetworkItemKey(INativeObject natObj, int itmIndx, int netfieldIndx, eDirection direction)
	    {
		    string keyToReturn = string.Empty;
		    IConnectionItem conn = null;

            if (direction == eDirection.Input)
            {
			    conn = (IConnectionItem)natObj.Inputs[itmIndx];
            }
            else
            {
			    conn = (IConnectionItem)natObj.Outputs[itmIndx];
            }

            if (conn != null)
            {
			    IApplicationItem appProfItm =  conn.ApplicationProfileTerminalItem;
			
			    if (appProfItm != null)
			    {
				    if (netfieldIndx == -1)
					    keyToReturn = appProfItm.Key;
				    else
                        keyToReturn = ((IStructItem)appProfItm).Fields[netfieldIndx].Key;
			    }
		    }
	    return keyToReturn;
	    }

	    /// <summary>
	    /// Returns true only for an input whose source, reached through any macro boundaries, is a
	    /// native object with FwID "1103" whose DATE output and DATE input are both connected to
	    /// network items.
	    /// </summary>
	    internal static bool IsConnectedToCalendar(IObjectItem objItem)
	    {
		    bool isConnected = false;
		    IAppObject conObj = null;
        
		    if (objItem != null && objItem.Direction == eDirection.Input)
            {
			    ITarget targIt = (ITarget)objItem;
			    ISource sourceIt = targIt.Source;
			    if (sourceIt != null)
                {
				    conObj = ((IObjectItem)sourceIt).ContainerObject;
				    if (conObj is IMacroObject)
                    {
                        // Continues from the macro-side item, so chains of macros are followed one
                        // hop per call.
                        isConnected = IsConnectedToCalendar((IObjectItem)sourceIt);
				    }
				    else if (conObj is INativeObject)
                    {
					    INativeObject natObj =  (INativeObject)conObj;
					    // "1103" has the same value as EXCEPTION_CALENDAR_OBJ.
					    if (natObj.FwID.ToString() == "1103")
                        {
						    if (GetConnectedNetworkItemKey(natObj, (int)FXForceUIMasterLogicItems.DATE, eDirection.Output) != string.Empty &&
                                GetConnectedNetworkItemKey(natObj, (int)FXForceUIMasterLogicItems.DATE, eDirection.Input) != string.Empty)
						    {
							    isConnected = true;
						    }
					    }
				    }
			    }
		    }
		    return isConnected;
	    }
    }
}
