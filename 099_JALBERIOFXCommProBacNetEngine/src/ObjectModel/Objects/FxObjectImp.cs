/*
 * Carries the behaviour that the FX object classes share: each one creates an instance, passing
 * itself and a table of procedures keyed by procedure type. The constructor subscribes to every
 * procedure's data event, so received data raises the inherited value-changed event with the
 * owning object as sender. It also sorts the owner's property list and builds an id-to-property
 * map, which identity, name, type and indexer lookups then read. Read requests of three kinds and
 * write requests are built from the matching procedure and the owner, and null is returned when
 * building fails.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.CommPro;
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects
{
    /// <summary>
    /// This class is the implementation of an FX object.
    /// It holds the implementation common to the FX object classes.
    /// </summary>
    class FxObjectImp : PollableItem
    {
        /// <summary>
        /// The wrapping FX object. It is the sender of value-change events and the subject of every
        /// request built here.
        /// </summary>
        ICommProObject _owner;
        /// <summary>
        /// The controller, set from outside through Owner. UniqueIdentifier reads its MAC address,
        /// so it needs this set first.
        /// </summary>
        IController _controllerOwner;
        /// <summary>
        /// The owner's own list, not a copy. It is sorted in place and used to find properties for
        /// SetData.
        /// </summary>
        VisitableList<BACnetProperty> _propertyList;
        /// <summary>
        /// Built once in the constructor. Properties added to the list later are not in the map, so
        /// Identifier, Name, Type and the indexer will not see them.
        /// </summary>
        Dictionary<eBACnetPropertyIdentifier, BACnetProperty> _propertyMap;
        bool _IsExplored;
        /// <summary>
        /// Keyed by procedure type. It is read by _getProcedure when requests are built.
        /// </summary>
        Hashtable _procTable;

        /// <summary>
        /// The base PollableItem constructor runs first, so polling starts at rate 5 and counter
        /// 60.
        /// </summary>
        public FxObjectImp(ICommProObject owner,Hashtable procTable) 
        {
            _owner=owner;
            _propertyList = owner.Properties;
            _procTable = procTable;
            foreach (IProcedure  iProc in _procTable.Values)
            {
                // Subscribes every procedure in the table, so data received by any of them raises
                // a single owner-level change event.
                iProc.DataReceivedEvent += new OperationStatusHandler(_dataReceivedEvent);
            }

            // The list is sorted before the map is built, and the map is built from the sorted
            // list.
            CommProUtility.SortByUIOrder(_propertyList);
            _propertyMap = BacnetPropertyRelationshipMaker.make(_propertyList);
        }

        public int Identifier()
        {
            // Locks on this instance while reading the object identifier and converting it to an
            // integer. The lookup throws if the map has no ObjectIdentifier entry.
            lock (this)
            {
                return Convert.ToInt32(_propertyMap[eBACnetPropertyIdentifier.ObjectIdentifier].Value);
            }
        }

        public String UniqueIdentifier()
        {
            // Owner must be set before this is called. The MAC and identifier are joined with a
            // separator, so MAC 1 with id 23 and MAC 12 with id 3 give different results.
            int mac = _controllerOwner.MacAddress;
            // Builds the result from the controller's MAC address and the owner's identifier. For
            // example, MAC 5 and identifier 120 give "5:120".
            return ( mac.ToString() + ":" + _owner.BACnetObjectIdentifier().ToString());
        }

        public String Name()
        {
            // Returns the stored name as is. The lookup throws if the map has no ObjectName entry.
            return _propertyMap[eBACnetPropertyIdentifier.ObjectName].Value;
        }

        public eBACnetObjectTypes Type()
        {
            return CommProConverter.ToBACnetObjectType(_propertyMap[eBACnetPropertyIdentifier.ObjectType].Value);
        }

        public IController Owner
        {
            get { return _controllerOwner; }
            set { _controllerOwner = value; }
        }

        public bool IsExplored
        {
            get { return _IsExplored; }
            set { _IsExplored = value; }
        }

        public VisitableList<BACnetProperty> Properties
        {
            get { return _propertyList; }
        }

        public BACnetProperty this[eBACnetPropertyIdentifier id]
        {
            get
            {
                // The id is checked against the map through the contract before the lookup.
                Check.Ensure(_propertyMap.ContainsKey(id));
                return _propertyMap[id];
            }
        }

        public void SetData(int id, string pValue)
        {
            // Finds the property by numeric id in the list. An id with no matching property is
            // silently ignored.
            BACnetProperty bProp = CommProUtility.FindBACnetPropertyById(id, _propertyList);
            if (bProp != null)
            {
                bProp.Value = CommProConverter.ToString(pValue);
            }
        }

        protected IProcedure _getProcedure(ProcedureType procType)
        {
            // A Hashtable returns null for an absent key, so a missing procedure arrives here as
            // null rather than as an exception.
            return (IProcedure)_procTable[procType];
        }

        private void _dataReceivedEvent(object sender, OperationEventArgs e)
        {
            // Ignores the sender and arguments, and reports the owning object, not the procedure,
            // as the source of the change.
            _fireObjectValueChange(_owner);
        }

        public WorkerRequest CreateObjectReadRequest(int priority, ReadProcedureType readType)
        {
            WorkerRequest wkReq = null;
            // Maps eAll to ReadExplore, eOnSelect to ReadExploreLight and eOnPoll to ReadOnPoll.
            // Any other read type falls through and returns null.
            if (readType == ReadProcedureType.eAll)
            {
                wkReq = _createObjectReadRequest(priority);
            }
            else if (readType == ReadProcedureType.eOnSelect)
                wkReq = _createObjectReadRequestLight(priority);
            else if (readType == ReadProcedureType.eOnPoll)
                wkReq = _createObjectReadRequestOnPoll(priority);

            return wkReq;
        }

        #region Privates
        public WorkerRequest CreateObjectWriteRequest(int priority)
        {
            WorkerRequest workerRequest = null;
            try
            {
                WritePropertyProcedureParams writeParams = new WritePropertyProcedureParams(_owner);
                IProcedure procedure = _getProcedure(ProcedureType.WriteProperty);
                // Any exception thrown while building the request is caught below, so callers must
                // be ready to receive null.
                Check.Require(procedure != null);

                workerRequest = new WorkerRequest(procedure,
                                                    ProcedureType.WriteProperty,
                                                    writeParams,
                                                    priority);
            }
            catch (Exception)
            {
                workerRequest = null;
            }

            return workerRequest;
        }

        /// <summary>
        /// Full read: pairs the ReadExplore procedure with parameters for the owner. Any exception
        /// leads to a null result.
        /// </summary>
        private WorkerRequest _createObjectReadRequest(int priority)
        {
            WorkerRequest workerRequest = null;
            try
            {
                ReadObjectProcedureParams procParams = new ReadObjectProcedureParams(_owner);
                IProcedure procedure = _getProcedure(ProcedureType.ReadExplore);
                Check.Require(procedure != null);


                workerRequest = new WorkerRequest(procedure,
                                                    ProcedureType.ReadExplore,
                                                    procParams,
                                                    priority);
            }
            catch (Exception)
            {
                workerRequest = null;
            }

            return workerRequest;
        }

        /// <summary>
        /// Select read: same shape as the full read, but uses the ReadExploreLight procedure.
        /// </summary>
        private WorkerRequest _createObjectReadRequestLight(int priority)
        {
            WorkerRequest workerRequest = null;
            try
            {
                ReadObjectProcedureParams procParams = new ReadObjectProcedureParams(_owner);
                IProcedure procedure = _getProcedure(ProcedureType.ReadExploreLight);
                Check.Require(procedure != null);

                workerRequest = new WorkerRequest(procedure,
                                                    ProcedureType.ReadExploreLight,
                                                    procParams,
                                                    priority);
            }
            catch (Exception)
            {
                workerRequest = null;
            }

            return workerRequest;
        }

        /// <summary>
        /// Polled read: same shape again, using the ReadOnPoll procedure.
        /// </summary>
        private WorkerRequest _createObjectReadRequestOnPoll(int priority)
        {
            WorkerRequest workerRequest = null;
            try
            {
                ReadObjectProcedureParams procParams = new ReadObjectProcedureParams(_owner);
                IProcedure procedure = _getProcedure(ProcedureType.ReadOnPoll);
                Check.Require(procedure != null);


                workerRequest = new WorkerRequest(procedure,
                                                    ProcedureType.ReadOnPoll,
                                                    procParams,
                                                    priority);
            }
            catch (Exception)
            {
                workerRequest = null;
            }

            return workerRequest;
        }

        #endregion
    }
}
